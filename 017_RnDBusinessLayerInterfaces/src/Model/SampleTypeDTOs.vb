' Defines data-transfer objects for sample types. The header class carries the scalar
' configuration fields, with validation attributes that bound string lengths and decimal ranges.
' The full class extends the header with nested profiles, location types, sub-samples, attributes,
' access rights, translations and an assigned document. EvaluateNestedTypes turns its enumerable
' collections into concrete lists, so each can be enumerated again without re-running whatever
' sequence first filled it. Two smaller classes describe a sample type by ID and version: one with
' a count, and one with planned and existing sample figures and a layout position.
Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model
''' <summary>
''' The nested collections are typed as IEnumerable, so they may hold deferred sequences until
''' EvaluateNestedTypes replaces them with lists.
''' </summary>
<HasUpshotModel("Validation.SampleType")>
Public Class SampleTypeFullDTO
    Inherits SampleTypeHeaderDTO
    Implements IConfigurationalDTOWithTranslations, IHasAttributes, IHasDocument, IEnumeratorEvaluator

    ''' <summary>
    ''' Backing field for AssignedDocument; the property reads and writes it directly, with no
    ''' checks or side effects.
    ''' </summary>
    Private _SOPDocument As DocumentHeaderDTO

    Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

    Public Property LocationTypes As IEnumerable(Of LocationTypeDTO)

    Public Property ParameterProfiles As IEnumerable(Of SampleTypeParameterProfileFullDTO)

    Public Property InfoProfiles As IEnumerable(Of SampleTypeInfoProfileFullDTO)

    Public Property SubSamples As IEnumerable(Of SampleTypeSampleTypeFullDTO)

    ''' <summary>
    ''' AccessRights, Translations and LocalizableProperties are already List types, so
    ''' EvaluateNestedTypes does not touch them.
    ''' </summary>
    Public Property AccessRights As List(Of AccessRightDTO)

    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

    Public Property AssignedDocument As DocumentHeaderDTO Implements IHasDocument.AssignedDocument
        Get
            Return _SOPDocument
        End Get
        Set(value As DocumentHeaderDTO)
            _SOPDocument = value
        End Set
    End Property

    ''' <summary>
    ''' Each non-null sequence is replaced by a new List of its current items, and null collections
    ''' stay null. Calling this again only copies the existing lists once more.
    ''' </summary>
    Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
        If Me.Attributes IsNot Nothing Then
            Me.Attributes = Me.Attributes.ToList()
        End If
        If LocationTypes IsNot Nothing Then
            LocationTypes = LocationTypes.ToList()
        End If
        If ParameterProfiles IsNot Nothing Then
            ParameterProfiles = ParameterProfiles.ToList()
        End If
        If InfoProfiles IsNot Nothing Then
            InfoProfiles = InfoProfiles.ToList()
        End If
        If SubSamples IsNot Nothing Then
            SubSamples = SubSamples.ToList()
        End If
    End Sub
End Class

Public Class SampleTypeHeaderDTO
    Inherits HasComputedAllowModify
    Implements IDTOWithLifecycle, ISupportsVersioning, IHasId, IAssignableToWorkspaceDTO

    ''' <summary>
    ''' Backing field for ObjectVersion, which exposes it through ISupportsVersioning.
    ''' </summary>
    Private _Version As Decimal?

    ''' <summary>
    ''' A single value serves as both ISupportsVersioning.ObjectId and IHasId.ID, so the two
    ''' interfaces always agree.
    ''' </summary>
    Public Property ID As Decimal? Implements ISupportsVersioning.ObjectId, IHasId.ID

    ''' <summary>
    ''' The type is nullable, but Required makes a null version fail DataAnnotations validation.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion
        Get
            Return _Version
        End Get
        Set(value As Decimal?)
            _Version = value
        End Set
    End Property

    Public Property EffectiveFrom As DateTimeOffset?

    Public Property EffectiveTill As DateTimeOffset?

    <MaxLength(80)>
    Public Property Description As String

    Public Property IsTemplate As NullableBool

    <MaxLength(1)>
    Public Property ConfirmUserId As String

    <MaxRangeDecimal(3)>
    Public Property ShelfLifeValue As Decimal

    <MaxLength(20)>
    Public Property ShelfLifeUnit As String

    <MaxRangeDecimal(3)>
    Public Property PlannedSamples As Decimal?

    Public Property FrequencyType As FrequencyType

    <MaxRangeDecimal(5)>
    Public Property FrequencyValue As Decimal

    <MaxLength(20)>
    Public Property FrequencyUnit As String

    Public Property InvertFrequency As NullableBool

    Public Property LastScheduled As DateTimeOffset?

    <MaxRangeDecimal(5)>
    Public Property LastCount As Decimal

    <MaxLength(40)>
    Public Property LastValue As String

    <MaxRangeDecimal(3)>
    Public Property Priority As Decimal?

    <MaxLength(20)>
    Public Property LabelFormat As String

    <MaxLength(80)>
    Public Property DescriptionDocument As String

    <MaxRangeDecimal(12, 4)>
    Public Property DescriptionDocumentVersion As Decimal?

    Public Property AllowAnyParameterProfile As NullableBool

    Public Property AllowAnyInfoProfile As NullableBool

    Public Property SampleCodeMask As String

    Public Property SampleChildCodeMask As String

    <MaxRangeDecimal(12, 0)>
    Public Property SampleLifeCycleID As Decimal?

    <MaxRangeDecimal(12, 4)>
    Public Property SampleLifeCycleVersion As Decimal?

    Public Property InheritAttribute As ThreeState

    <MaxLength(1)>
    Public Property InheritGroupKey As String

    <MaxLength(2)>
    Public Property SampleTypeClass As String

    Public Property LogHistory As NullableBool

    <MaxRangeDecimal(12, 4)>
    Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

    <MaxLength(40)>
    Public Property LifeCycleDescription As String

    <MaxRangeDecimal(5)>
    Public Property Sequence As Decimal

    <MaxLength(20)>
    Public Property ShortDescription As String

    <MaxLength(255)>
    Public Property StatusStyle1 As String

    <MaxLength(255)>
    Public Property ModifyReason As String

    ''' <summary>
    ''' True for any non-null, non-empty ModifyReason. A reason of only spaces, such as "  ", still
    ''' counts as having comments.
    ''' </summary>
    Public ReadOnly Property HasComments As Boolean
        Get
            Return Not String.IsNullOrEmpty(ModifyReason)
        End Get
    End Property

    <MaxRangeDecimal(12)>
    Public Property SampleTypeContext As Decimal?

    <MaxLength(40)>
    Public Property SampleTypeContextDescription As String

    ''' <summary>
    ''' This is fixed to SampleType for every instance and does not depend on any field value.
    ''' </summary>
    Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
        Get
            Return Global.RnD.Common.Enums.ObjectType.SampleType
        End Get
    End Property

    ''' <summary>
    ''' For example, ShortDescription "ABC" and Sequence 3 produce "ST: ABC Sequence: 3." A null
    ''' ShortDescription leaves that slot empty.
    ''' </summary>
    Public Overrides Function GetIdentifier() As String
        Return String.Format("ST: {0} Sequence: {1}.", ShortDescription, Sequence)
    End Function

    ''' <summary>
    ''' Returns just ShortDescription, or an empty string when it is null, because String.Format
    ''' renders a null argument as empty.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}", ShortDescription)
    End Function

    ''' <summary>
    ''' These three properties have no access modifier, which in a class makes them Public. Status
    ''' also implements IDTOWithLifecycle.Status.
    ''' </summary>
    <MaxRangeDecimal(12, 0)>
    Property LifeCycle As Decimal?

    Property StatusDescription As String

    Property Status As Decimal? Implements IDTOWithLifecycle.Status

    Public Property Active As NullableBool

    Public Property AllowModify As AllowModify


    ''' <summary>
    ''' Internal unique identifier of this object.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

End Class

''' <summary>
''' Refers to a sample type by ID and version, with a count. Only ID carries IgnoreCompare.
''' </summary>
Public Class AssignedSampleTypeDTO
    Inherits BaseDTO

    <IgnoreCompare>
    Public Property ID As Decimal

    Public Property Version As Decimal

    Public Property Count As Int32


End Class
''' <summary>
''' PlannedSamples is nullable while ExistingSamples always has a value. Both ID and
''' ShortDescription carry IgnoreCompare.
''' </summary>
Public Class AssignableSampleTypeDTO
    Inherits BaseDTO

    <IgnoreCompare>
    Public Property ID As Decimal

    Public Property Version As Decimal

    Public Property Description As String
    Public Property PlannedSamples As Decimal?
    Public Property ExistingSamples As Decimal

    <IgnoreCompare>
    Public Property ShortDescription As String

    Public Property Sequence As Decimal
    ' Position in the layout (workspace)
    Public Property Position As Decimal
End Class
End Namespace

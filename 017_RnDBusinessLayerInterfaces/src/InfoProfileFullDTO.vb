' Defines the data transfer objects for an info profile: a header type with identity, versioning,
' lifecycle, display and window-size values, and a full type that adds access rights, attributes,
' field definitions and translations. The header maps its properties onto several shared
' interfaces, so versioning, lifecycle, workspace and id-based code read the same values. Before a
' full object is persisted, EvaluateNestedTypes must turn its deferred sequences into lists,
' including those inside each nested field definition.
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

<HasUpshotModel("Validation.InfoProfile")>
Public Class InfoProfileHeaderDTO
    Inherits HasComputedAllowModify
    Implements ISupportsVersioning
    Implements IDTOWithLifecycle
    Implements IAssignableToWorkspaceDTO
    Implements IHasId

    ''' <summary>
    ''' One property backs both ISupportsVersioning.ObjectId and IHasId.ID, so both interfaces
    ''' always see the same id.
    ''' </summary>
    Public Property ID As Decimal? Implements ISupportsVersioning.ObjectId, IHasId.ID
    ''' <summary>
    ''' ObjectVersion is required but left out of comparisons.
    ''' </summary>
    <IgnoreCompare>
    <Required>
    <MaxRangeDecimal(12, 4)> Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion
    Public Property EffectiveFrom As DateTimeOffset?
    Public Property EffectiveTill As DateTimeOffset?

    <MaxLength(80)> Public Property Description As String
    ''' <summary>
    ''' Being a plain Decimal, an unset width reads as 0 rather than Nothing.
    ''' </summary>
    <MaxRangeDecimal(4)> Public Property WinSizeX As Decimal ' Not nullable in db
    <MaxRangeDecimal(4)> Public Property WinSizeY As Decimal ' Not nullable in db
    Public Property IsProtected As ThreeState
    Public Property IsHidden As ThreeState
    Public Property IsTemplate As NullableBool
    <MaxLength(2)> Public Property InfoProfileClass As String
    Public Property LogHistory As NullableBool

    <MaxRangeDecimal(12, 0)> Public Property LifeCycle As Decimal?
    <MaxRangeDecimal(12, 4)> Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
    <MaxLength(40)> Public Property LifeCycleDescription As String
    <MaxLength(255)> Public Property StatusStyle1 As String
    <MaxRangeDecimal(5)> Public Property Sequence As Decimal? ' was decimal? no real impact
    Public Property IsCurrent As NullableBool
    <MaxRangeDecimal(12, 0)> Public Property SampleLifeCycleID As Decimal?

    ' Properties required for Import/Export
    ' (Not present in Interfaces DTO)
    <MaxLength(20)> Public Property ShortDescription As String
    <IgnoreCompare> Public Property InheritAttribute As ThreeState
    Public Property IsCreatedAfterFixRendering As Boolean?

    Public Property ImageLink As String
    Public Property LastComment As String

    <MaxLength(80)> Public Property DisplayTitle As String

    Public Property StepStatus As Decimal?

    ''' <summary>
    ''' True only when LastComment is neither Nothing nor empty; a comment made only of spaces still
    ''' counts.
    ''' </summary>
    Public ReadOnly Property HasComments As Boolean
        Get
            Return Not String.IsNullOrEmpty(LastComment)
        End Get
    End Property

    ''' <summary>
    ''' Fixed for the type, whatever the instance holds.
    ''' </summary>
    Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
        Get
            Return ObjectType.InfoProfile
        End Get
    End Property

    ''' <summary>
    ''' ShortDescription "AB" with Sequence 3 gives "IP: AB Sequence: 3."; a Nothing Sequence leaves
    ''' that slot blank.
    ''' </summary>
    Public Overrides Function GetIdentifier() As String
        Return String.Format("IP: {0} Sequence: {1}.", ShortDescription, Sequence)
    End Function

    Public Overrides Function ToString() As String
        ' A Nothing ShortDescription yields an empty string, not Nothing.
        Return String.Format("{0}", ShortDescription)
    End Function

    ''' <summary>
    ''' Skipped by data contract serialization, so it doesn't travel with the serialized object.
    ''' </summary>
    <IgnoreDataMember> Public Property StatusDescription As String
    <IndexOn("state")> Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

    Public Property Active As NullableBool

    ''' <summary>
    ''' Has no field of its own; it reads and writes through the object's IHasAllowModify
    ''' implementation.
    ''' </summary>
    Public Property AllowModify As AllowModify
        Get
            Return DirectCast(Me, IHasAllowModify).AllowModify
        End Get
        Set(value As AllowModify)
            DirectCast(Me, IHasAllowModify).AllowModify = value
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

End Class
''' <summary>
''' Full profile, as imported, exported or persisted with its nested collections.
''' </summary>
Public Class InfoProfileFullDTO
    Inherits InfoProfileHeaderDTO
    Implements IConfigurationalDTOWithTranslations
    Implements IHasAttributes
    Implements IEnumeratorEvaluator

    Public Property AccessRights As List(Of AccessRightDTO)
    Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
    Public Property InfoFieldDefinitions As IEnumerable(Of InfoProfileInfoFieldDefinitionFullDTO)
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

    ''' <summary>
    ''' This method *must* be called when object is used for persisting data objects
    ''' </summary>
    Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
        ' ToList runs any deferred query once and keeps the result, so later enumerations don't
        ' evaluate it again; Nothing stays Nothing.
        If Attributes IsNot Nothing Then
            Attributes = Attributes.ToList
        End If

        ' The list is stored first, so the loop updates the same definition objects that are kept.
        ' Each definition then materializes its own nested sequences.
        If InfoFieldDefinitions IsNot Nothing Then
            InfoFieldDefinitions = InfoFieldDefinitions.ToList

            For Each fieldDefinition In InfoFieldDefinitions
                fieldDefinition.EvaluateNestedTypes()
            Next
        End If
    End Sub

End Class

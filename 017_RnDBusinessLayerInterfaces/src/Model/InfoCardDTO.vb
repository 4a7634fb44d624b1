' Defines the data transfer objects for info cards. InfoCardHeaderDTO holds a card's identity, its
' link to a parent object, lifecycle and display settings, and validation constraints declared as
' attributes. InfoCardFullDTO adds the card's access rights, attributes, info fields and image.
' EvaluateNestedTypes turns those sequences into lists and then descends into each info field.
' Several empty subclasses give each parent kind its own header type. The remaining classes carry
' an assignment result and a specification-level card comparison.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports YAXLib

Namespace Model
    <HasUpshotModel("Validation.InfoCard")>
    Public Class InfoCardHeaderDTO
        Inherits BaseDTO
        Implements IDTOWithLifecycle, IHasSample, IHasRequest, Belmebex.Model.Interfaces.IHasSpecification, IAssignableToWorkspaceDTO

#Region "Fields"

        ''' <summary>
        ''' Only ID, SpecificationValue, Version, LifeCycle and LifecycleVersion use explicit
        ''' backing fields; every other property is auto-implemented.
        ''' </summary>
        Private _ID As Decimal?

        ''' <summary>
        ''' Holds the value behind SpecificationValue; the field is named for a parent rather than a
        ''' specification.
        ''' </summary>
        Private _ParentValue As String

        Private _ParentVersion As Decimal?

        Private _LifeCycleID As Decimal?

        Private _LifeCycleVersion As Decimal?

#End Region

#Region "Properties"

        <IgnoreCompare>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property ID As Decimal?
            Get
                Return _ID
            End Get
            Set(value As Decimal?)
                _ID = value
            End Set
        End Property

        ''' <summary>
        ''' One property implements three interface members at once. A caller that reads the card as
        ''' a specification, sample or request holder gets the same number back, so a card records a
        ''' single parent id whatever the parent kind.
        ''' </summary>
        <IgnoreCompare>
        <MaxRangeDecimal(12)>
        Public Property ParentID As Decimal? Implements Belmebex.Model.Interfaces.IHasSpecification.SpecId, IHasSample.SampleId, IHasRequest.RequestId

        <IgnoreCompare>
        Public Property SpecificationValue As String Implements Belmebex.Model.Interfaces.IHasSpecification.SpecificationValue
            Get
                Return _ParentValue
            End Get
            Set(value As String)
                _ParentValue = value
            End Set
        End Property

        ''' <summary>
        ''' Stored in _ParentVersion and exposed to IHasSpecification callers as the specification
        ''' version.
        ''' </summary>
        <IgnoreCompare>
        <MaxRangeDecimal(12)>
        Public Property Version As Decimal? Implements Belmebex.Model.Interfaces.IHasSpecification.Version
            Get
                Return _ParentVersion
            End Get
            Set(value As Decimal?)
                _ParentVersion = value
            End Set
        End Property

        <Required>
        <MaxRangeDecimal(9)>
        Public Property InfoCardNodeNumber As Decimal?

        <Required>
        <MaxRangeDecimal(12, 4)>
        Public Property InfoProfileVersion As Decimal?

        <MaxLength(80)>
        Public Property Description As String

        <MaxLength(80)>
        Public Property DisplayTitle As String

        ''' <summary>
        ''' The tag 020's info card comparison matches cards on when their info profiles differ.
        ''' </summary>
        Public Property TAG As String
        Public Property ShortDescription As String

        ''' <summary>
        ''' YAXDontSerialize keeps this out of YAXLib XML. A card read back from XML therefore has
        ''' the Decimal default of 0 here until something else sets it.
        ''' </summary>
        <Required>
        <MaxRangeDecimal(4)>
        <YAXDontSerialize>
        Public Property WindowSizeX As Decimal

        <Required>
        <MaxRangeDecimal(4)>
        <YAXDontSerialize>
        Public Property WindowSizeY As Decimal

        Public Property ExecutionStartDate As DateTimeOffset?

        Public Property ExecutionEndDate As DateTimeOffset?

        Public Property IsProtected As ThreeState

        Public Property IsHidden As ThreeState

        Public Property IsManuallyAdded As NullableBool

        <MaxRangeDecimal(12)>
        Public Property NextInfoField As Decimal?

        <MaxLength(2)>
        Public Property InfoCardClass As String

        <PreventCustomExport>
        Public Property LogHistory As NullableBool

        <PreventCustomExport>
        Public Property AccessRight As AccessRight

        ''' <summary>
        ''' Stored in _LifeCycleID. Only LifecycleVersion and Status belong to IDTOWithLifecycle;
        ''' this id does not.
        ''' </summary>
        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle As Decimal?
            Get
                Return _LifeCycleID
            End Get
            Set(value As Decimal?)
                _LifeCycleID = value
            End Set
        End Property

        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
            Get
                Return _LifeCycleVersion
            End Get
            Set(value As Decimal?)
                _LifeCycleVersion = value
            End Set
        End Property

        Public Property LifeCycleDescription As String

        ''' <summary>
        ''' Thumbnail and StatusStyle1 start as an empty string instead of Nothing, so readers get a
        ''' non-null value unless it is set to Nothing explicitly.
        ''' </summary>
        Public Property Thumbnail As String = String.Empty

        <YAXDontSerialize>
        Public Property HasMandatoryInfoFields As Boolean

        Public Property StatusStyle1 As String = String.Empty

        Public Property IpEffectiveDateTime As DateTimeOffset?

        Public Property IsCreatedAfterFixRendering As Boolean?

        Public Property ImageLink As String

        <YAXDontSerialize>
        Public Property FrequencyType As FrequencyType

#End Region

        ''' <summary>
        ''' Builds a readable label from the parent id, short description and node number. For
        ''' example, ParentID 15, ShortDescription "QC" and node 3 give "Parent: 15 IC: QC ICNode:
        ''' 3.". A Decimal? with no value formats as an empty string, which leaves a double space
        ''' after the colon.
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return String.Format("Parent: {0} IC: {1} ICNode: {2}.", ParentID, ShortDescription, InfoCardNodeNumber)
        End Function

        ''' <summary>
        ''' Returns ShortDescription unchanged, so the result is Nothing when no short description
        ''' is set.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ShortDescription
        End Function

        <PreventCustomExport>
        <UnilinkIgnoreMapping>
        Public Property AllowModify As AllowModify

        <PreventCustomExport>
        <UnilinkIgnoreMapping>
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

        Public Property Active As NullableBool

        <PreventCustomExport>
        <UnilinkIgnoreMapping>
        Public Property StatusDescription As String

        <YAXDontSerialize>
        <UnilinkIgnoreMapping>
        Public Property StepStatus As Decimal?

        ''' <summary>
        ''' Non-nullable, unlike ID, so an unset card reports 0 to IAssignableToWorkspaceDTO
        ''' callers.
        ''' </summary>
        <PreventCustomExport>
        <UnilinkIgnoreMapping>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

        Public Property ObjectType As String

    End Class

    ''' <summary>
    ''' YAXLib writes this class under the element name "InfoCard" instead of the class name.
    ''' </summary>
    <YAXSerializeAs("InfoCard")>
    Public Class InfoCardFullDTO
        Inherits InfoCardHeaderDTO
        Implements IHasAttributes, IEnumeratorEvaluator

        ''' <summary>
        ''' The property is typed as an interface, so YAXDeserializeInto tells YAXLib to build a
        ''' List(Of AccessRightDTO) when reading. Each item is written as an "AccessRight" element.
        ''' </summary>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
        <YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
        <PreventCustomExport>
        Public Property AccessRights As IEnumerable(Of AccessRightDTO)

        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="InfoField")>
        <YAXDeserializeInto(GetType(List(Of InfoFieldFullDTO)))>
        Public Property InfoFields As IEnumerable(Of InfoFieldFullDTO)

        Public Property Image As DocumentDTO

        ''' <summary>
        ''' Replaces each non-null sequence with a List, so any deferred query runs once and later
        ''' enumerations see fixed contents. Sequences that are Nothing stay Nothing.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Me.AccessRights IsNot Nothing Then
                Me.AccessRights = Me.AccessRights.ToList
            End If
            If Me.Attributes IsNot Nothing Then
                Me.Attributes = Me.Attributes.ToList
            End If
            If Me.InfoFields IsNot Nothing Then
                Me.InfoFields = Me.InfoFields.ToList
                ' Runs after the ToList assignment, so the recursion reaches the same field
                ' objects the card now stores.
                For Each lInfoField In InfoFields
                    lInfoField.EvaluateNestedTypes()
                Next
            End If
        End Sub

    End Class

    ''' <summary>
    ''' This and the following empty subclasses add no members. They only give the header a distinct
    ''' type per parent kind: specification, sample, request, worksheet, plate and workflow.
    ''' </summary>
    Public Class SpecificationInfoCardHeaderDTO
        Inherits InfoCardHeaderDTO

    End Class

    Public Class SampleInfoCardHeaderDTO
        Inherits InfoCardHeaderDTO

    End Class

    Public Class RequestInfoCardHeaderDTO
        Inherits InfoCardHeaderDTO

    End Class

    Public Class WorkSheetInfoCardHeaderDTO
        Inherits InfoCardHeaderDTO

    End Class

    Public Class PlateInfoCardHeaderDTO
        Inherits InfoCardHeaderDTO

    End Class

    Public Class WorkflowInfoCardHeaderDTO
        Inherits InfoCardHeaderDTO

    End Class

    Public Class AssignInfoCardResponseDTO
        Inherits AssignObjectsResultDTO

        ''' <summary>
        ''' A public field initialized to an empty list, so it is not Nothing unless code assigns
        ''' Nothing to it.
        ''' </summary>
        Public AssignedItems As New List(Of InfoCardFullDTO)

    End Class

    ''' <summary>
    ''' Pairs two card key sets with a flag that records whether they were found to differ.
    ''' </summary>
    Public Class SpecificationInfoCardCompare

        Property Difference As Boolean

        Property OriginalInfoCard As SpecificationInfoCardKeys

        Property ComparedInfoCard As SpecificationInfoCardKeys

    End Class

    Public Class SpecificationInfoCardKeys

        ''' <summary>
        ''' The arguments are positional in this order: card id, node number, specification id,
        ''' specification version. Swapping them compiles without error, because all four are
        ''' Decimal?.
        ''' </summary>
        Public Sub New(aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aSpecificationId As Decimal?, aSpecificationVersion As Decimal?)
            ID = aInfoCardId
            InfoCardNodeNumber = aInfoCardNodeNumber
            SpecificationId = aSpecificationId
            SpecificationVersion = aSpecificationVersion
        End Sub

        Property ID As Decimal?

        Property InfoCardNodeNumber As Decimal?

        Property SpecificationId As Decimal?

        Property SpecificationVersion As Decimal?

    End Class

End Namespace

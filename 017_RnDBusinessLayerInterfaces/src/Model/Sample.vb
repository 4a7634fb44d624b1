' Defines the data-transfer objects for a sample. SampleHeaderDTO holds the scalar fields, with
' length and range validation attributes and serialization hints. SampleFullDTO extends it with
' nested collections, and SampleGridRowDTO extends that with a save flag.
' SampleFullDTO.EvaluateNestedTypes replaces deferred sequences with lists and recurses into
' parameter groups and info cards, so later enumeration and serialization work on materialized
' data. The nullable ID backs several identity interfaces and the derived UNIQUE_ID.
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports YAXLib
Imports System.ComponentModel.DataAnnotations

Namespace Model
    ''' <summary>
    ''' Full sample form: the header fields plus attributes, location types, info fields, parameter
    ''' groups, info cards and access rights, each as an independent collection that may be Nothing.
    ''' </summary>
    <RnD.Common.Attributes.HasUpshotModel("Validation.Sample")>
    <YAXSerializeAs("Sample")>
    Public Class SampleFullDTO
        Inherits SampleHeaderDTO
        Implements IHasInfocardsAndAttributes
        Implements IEnumeratorEvaluator
        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasInfocardsAndAttributes.Attributes
        ''' <summary>
        ''' The property is declared as an interface sequence, so YAXDeserializeInto tells the
        ''' deserializer which concrete List type to build.
        ''' </summary>
        <YAXDeserializeInto(GetType(List(Of LocationTypeDTO)))>
        Public Property LocationTypes As IEnumerable(Of LocationTypeDTO)
        <PreventCustomExport>
        <YAXDeserializeInto(GetType(List(Of InfoFieldDTO)))>
        Public Property InfoFields As IEnumerable(Of InfoFieldDTO)
        ''' <summary>
        ''' Recursive collection serialization writes each group under its own ParameterGroup
        ''' element.
        ''' </summary>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="ParameterGroup")>
        <YAXDeserializeInto(GetType(List(Of ParameterGroupFullDTO)))>
        Public Property ParameterGroups As IEnumerable(Of ParameterGroupFullDTO)
        Public Property InfoCards As IEnumerable(Of InfoCardFullDTO) Implements IHasInfocardsAndAttributes.InfoCards
        <YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
        <PreventCustomExport>
        Public Property AccessRights As List(Of AccessRightDTO)

        ''' <summary>
        ''' Excluded from XML serialization, so the flag does not round-trip through YAX output.
        ''' </summary>
        <YAXDontSerialize>
        Public Property HasSOP As Boolean
        <YAXDontSerialize>
        <PreventCustomExport>
        Public Property TransactionId As Long

        ''' <summary>
        ''' Each collection that is Nothing stays Nothing. The others are replaced by a List, so a
        ''' deferred query runs once here instead of on every enumeration. AccessRights is already
        ''' declared as a List and is not touched.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If (Attributes IsNot Nothing) Then
                Attributes = Attributes.ToList()
            End If
            If (LocationTypes IsNot Nothing) Then
                LocationTypes = LocationTypes.ToList()
            End If
            If (InfoFields IsNot Nothing) Then
                InfoFields = InfoFields.ToList()
            End If
            If (ParameterGroups IsNot Nothing) Then
                ParameterGroups = ParameterGroups.ToList()
                ' The loop runs over the list just stored, so each nested EvaluateNestedTypes call
                ' changes the same objects the property now holds rather than throwaway results of
                ' a re-run query.
                For Each pg As ParameterGroupFullDTO In ParameterGroups
                    pg.EvaluateNestedTypes()
                Next
            End If
            If (InfoCards IsNot Nothing) Then
                InfoCards = InfoCards.ToList()
                For Each ic As InfoCardFullDTO In InfoCards
                    ic.EvaluateNestedTypes()
                Next
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Row form used in grids; ShouldSaveChanges starts as True, so a row is marked for saving
    ''' unless code clears the flag.
    ''' </summary>
    Public Class SampleGridRowDTO
        Inherits SampleFullDTO
        Public Property ShouldSaveChanges As Boolean = True
    End Class

    Public Class AssignObjectToSampleResponseDTO
        Inherits AssignObjectsResultDTO

        ''' <summary>
        ''' Initialized to an empty list, so callers can Add items without first checking for
        ''' Nothing.
        ''' </summary>
        Public AssignedItems As New List(Of String)

    End Class

    ''' <summary>
    ''' Sample header: scalar fields shared by all sample DTOs, with one nullable ID that serves
    ''' both as the sample id and the generic IHasId id.
    ''' </summary>
    Public Class SampleHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle
        Implements IHasSample
        Implements RnD.Common.Interfaces.IHasId
        Implements RnD.Common.Interfaces.ISupportsCodeMask
        Implements IDTOWithExecDates
        Implements RnD.Common.Interfaces.IAssignableToWorkspaceDTO
        Implements IHasParent

        ''' <summary>
        ''' A single property implements two interface members, so IHasSample.SampleId and IHasId.ID
        ''' can never disagree.
        ''' </summary>
        Public Property ID As Decimal? Implements IHasSample.SampleId, RnD.Common.Interfaces.IHasId.ID
        <MaxLength(20)>
<IgnoreCompare>        Public Property CodeMask As String Implements RnD.Common.Interfaces.ISupportsCodeMask.CodeMask
        <MaxLength(80)>
        Public Property Description As String

        Public Property CreationDate As DateTimeOffset?

        <YAXDontSerialize>
        <IgnoreCompare>
        Public Property HasAssignableSample As Boolean
        <YAXDontSerialize>
        <IgnoreCompare>
        Public Property HasChildSamples As Boolean
        <MaxLength(255)>
        Public Property StatusStyle1 As String


        <MaxRangeDecimal(12)>
        Public Property TemplateId As Decimal? Implements ISupportsCodeMask.TemplateId
        <MaxLength(20)>
<IgnoreCompare>        Public Property TemplateShortDescription As String Implements ISupportsCodeMask.TemplateShortDescription
        <MaxRangeDecimal(12, 4)>
        Public Property TemplateVersion As Decimal? Implements ISupportsCodeMask.TemplateVersion

        <MaxRangeDecimal(3)>
        Public Property ShelfLifeValue As Decimal?
        <MaxLength(20)>
        Public Property ShelfLifeUnit As String
        Public Property SamplingDate As DateTimeOffset?
        <MaxRangeDecimal(10)>
        Public Property CreatedBy As Decimal?
        <UserNameAttribute>
        Public Property CreatedByUsername As String
        Public Property ExecutionStartDate As DateTimeOffset? Implements IDTOWithExecDates.ExecutionStartDate
        Public Property ExecutionEndDate As DateTimeOffset? Implements IDTOWithExecDates.ExecutionEndDate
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
        <MaxLength(2)>
        Public Property SampleClass As String

        Public Property Date1 As DateTimeOffset?
        Public Property Date2 As DateTimeOffset?
        Public Property Date3 As DateTimeOffset?
        Public Property Date4 As DateTimeOffset?
        Public Property Date5 As DateTimeOffset?
        <PreventCustomExport>
        Public Property LogHistory As NullableBool
        Public Property Comment As String
        Public Property LastComment As String
        <MaxLength(255)>
        Public Property ModifyReason As String

        ''' <summary>
        ''' Looks only at ModifyReason, not Comment or LastComment: Nothing or "" gives False, while
        ''' a value of " " gives True.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(ModifyReason)
            End Get
        End Property

        Public Property IsIntervention As NullableBool
        <MaxLength(80)>
        Public Property LifeCycleDescription As String

        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

        <MaxRangeDecimal(12)>
        <IgnoreCompare>
        Public Property Study As Decimal?
        <MaxRangeDecimal(12)>
        Public Property SampleContext As Decimal?
        <MaxLength(40)>
        Public Property SampleContextDescription As String
        ''' <summary>
        ''' Wraps CodeMask in a fixed prefix and trailing dot, e.g. CodeMask "ABC" gives "SC: ABC."
        ''' and Nothing gives "SC: .".
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return String.Format("SC: {0}.", Me.CodeMask)
        End Function
        ''' <summary>
        ''' The getter always returns Sample and the setter discards its value, so assigning this
        ''' property, including during deserialization, has no effect.
        ''' </summary>
        Public Property ObjectType As ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.Sample
            End Get
            Set(ByVal value As ObjectType)
            End Set
        End Property

        ''' <summary>
        ''' String.Format turns a Nothing CodeMask into an empty string, so ToString never returns
        ''' Nothing.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", CodeMask)
        End Function
        ''' <summary>
        ''' Backing field for LifeCycle; the property reads and writes it with no extra logic.
        ''' </summary>
        Private _LifeCycleID As Decimal?
        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle As Decimal?
            Get
                Return _LifeCycleID
            End Get
            Set(ByVal value As Decimal?)
                _LifeCycleID = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows hides the base AllowModify instead of overriding it: code that holds the object
        ''' as HasComputedAllowModify sees the base member, not this one.
        ''' </summary>
        Public Shadows Property AllowModify As AllowModify

        Public Property StatusDescription As String
        Public Property Active As NullableBool

        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

        ''' <summary>
        ''' Derived from ID: no value gives 0D, and ID 42 gives 42. The setter is empty, so writes
        ''' through IAssignableToWorkspaceDTO are ignored.
        ''' </summary>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
            Get
                If Not ID.HasValue Then
                    Return 0D
                End If
                Return ID.Value
            End Get
            Set(ByVal Value As Decimal)
            End Set
        End Property
        ''' <summary>
        ''' Starts as False and is excluded from both XML serialization and custom export, so it
        ''' only carries state in memory.
        ''' </summary>
        <YAXDontSerialize>
        <PreventCustomExport>
        Public Property HasDocumentsInInfofield As Boolean = False
    End Class

End Namespace

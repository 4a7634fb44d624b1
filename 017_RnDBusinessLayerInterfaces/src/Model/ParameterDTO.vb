' Data-transfer objects for a parameter group, its parameters and their nested methods, specs,
' access rights and documents. YAXLib attributes map them to and from XML, and the validation
' attributes limit field lengths and numeric ranges. ParameterGroupFullDTO holds ParameterFullDTO
' items, which hold MethodFullDTO items. EvaluateNestedTypes walks down that tree and replaces
' each IEnumerable property it handles with a List, so later reads use fixed contents instead of
' re-running a deferred sequence.
Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports YAXLib

Namespace Model
    ''' <summary>
    ''' Full parameter, serialized as a "Parameter" element, extending the header data with its
    ''' child collections.
    ''' </summary>
    <YAXSerializeAs("Parameter")>
    Public Class ParameterFullDTO
        Inherits ParameterHeaderDTO
        Implements IHasAttributes,
                   IEnumeratorEvaluator
        ''' <summary>
        ''' YAXDeserializeInto tells the deserializer to build a List(Of MethodFullDTO), because the
        ''' property's interface type cannot be instantiated.
        ''' </summary>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="Method")>
        <YAXDeserializeInto(GetType(List(Of MethodFullDTO)))>
        Public Property Methods As IEnumerable(Of MethodFullDTO)

        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

        ''' <summary>
        ''' A single spec set kept apart from AllSpecs; EvaluateNestedTypes never touches it.
        ''' </summary>
        Public Property Specs As SpecSetDTO
            Get
                Return _Specs
            End Get
            Set(ByVal value As SpecSetDTO)
                _Specs = value
            End Set
        End Property
        Dim _Specs As SpecSetDTO

        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="SpecSet")>
        <YAXDeserializeInto(GetType(List(Of SpecSetDTO)))>
        Public Property AllSpecs As IEnumerable(Of SpecSetDTO)
            Get
                Return _AllSpecs
            End Get
            Set(ByVal value As IEnumerable(Of SpecSetDTO))
                _AllSpecs = value
            End Set
        End Property
        Dim _AllSpecs As IEnumerable(Of SpecSetDTO)

        ''' <summary>
        ''' Already a concrete List, so EvaluateNestedTypes leaves it as is; PreventCustomExport is
        ''' applied to it.
        ''' </summary>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
        <YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
        <PreventCustomExport>
        Public Property AccessRights As List(Of AccessRightDTO)
            Get
                Return _AccessRights
            End Get
            Set(ByVal value As List(Of AccessRightDTO))
                _AccessRights = value
            End Set
        End Property
        Dim _AccessRights As List(Of AccessRightDTO)

        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="ParameterDocument")>
        <YAXDeserializeInto(GetType(List(Of ParameterDocumentDTO)))>
        Public Property Documents As IEnumerable(Of ParameterDocumentDTO)
            Get
                Return _Documents
            End Get
            Set(ByVal value As IEnumerable(Of ParameterDocumentDTO))
                _Documents = value
            End Set
        End Property
        Dim _Documents As IEnumerable(Of ParameterDocumentDTO)

        ''' <summary>
        ''' Kept out of the XML and not derived from Documents in this class, so whoever fills the
        ''' DTO must set it to match.
        ''' </summary>
        <YAXDontSerialize>
        Public Property HasDocuments As Boolean
            Get
                Return _HasDocuments
            End Get
            Set(ByVal value As Boolean)
                _HasDocuments = value
            End Set
        End Property
        Dim _HasDocuments As Boolean

        <YAXDontSerialize>
        Public Property HasAttributes As Boolean
            Get
                Return _HasAttributes
            End Get
            Set(ByVal value As Boolean)
                _HasAttributes = value
            End Set
        End Property
        Dim _HasAttributes As Boolean

        ''' <summary>
        ''' Methods are materialized and then evaluated one by one, with Nothing entries skipped.
        ''' Attributes, AllSpecs and Documents are only turned into lists, and their elements are
        ''' not visited.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Me.Methods IsNot Nothing Then
                ' Converting before the loop means the nested calls change objects held in the
                ' stored list. If the source were a deferred query that builds new items on each
                ' pass, those changes would be lost on the next enumeration.
                Me.Methods = Me.Methods.ToList()
                For Each M As MethodFullDTO In Methods
                    If M IsNot Nothing Then
                        M.EvaluateNestedTypes()
                    End If
                Next
            End If

            If Me.Attributes IsNot Nothing Then
                Me.Attributes = Me.Attributes.ToList()
            End If

            If AllSpecs IsNot Nothing Then
                AllSpecs = AllSpecs.ToList()
            End If

            If Me.Documents IsNot Nothing Then
                Me.Documents = Me.Documents.ToList()
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Group-level DTO, serialized as "ParameterGroup", that owns the full parameters.
    ''' </summary>
    <HasUpshotModel("Validation.ParameterGroup")>
    <YAXSerializeAs("ParameterGroup")>
    Public Class ParameterGroupFullDTO
        Inherits ParameterGroupHeaderDTO
        Implements IHasAttributes, IEnumeratorEvaluator
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="Parameter")>
        <YAXDeserializeInto(GetType(List(Of ParameterFullDTO)))>
        Public Property Parameters As IEnumerable(Of ParameterFullDTO)

        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
        <YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
        <PreventCustomExport>
        Public Property AccessRights As List(Of AccessRightDTO)
            Get
                Return _AccessRights
            End Get
            Set(ByVal value As List(Of AccessRightDTO))
                _AccessRights = value
            End Set
        End Property
        Dim _AccessRights As List(Of AccessRightDTO)

        ''' <summary>
        ''' Recursion goes through each parameter's own EvaluateNestedTypes, which in turn
        ''' materializes that parameter's methods, so one call on the group fixes the whole tree
        ''' below it.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Me.Parameters IsNot Nothing Then
                Me.Parameters = Me.Parameters.ToList()
                For Each CGV As ParameterFullDTO In Parameters
                    CGV.EvaluateNestedTypes()
                Next
            End If

            If Me.Attributes IsNot Nothing Then
                Me.Attributes = Me.Attributes.ToList()
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Scalar fields shared by every parameter group representation; the Full subclass adds the
    ''' collections.
    ''' </summary>
    Public Class ParameterGroupHeaderDTO
        Inherits ContextKeysWithAllowModifyDTO
        Implements IHasSample, IHasValues, IHasComment, IDTOWithExecDates, IDTOWithLifecycle, IHasParent

        Public Property SampleId As Decimal? Implements IHasSample.SampleId
        ''' <summary>
        ''' Required together with the range limit means validation rejects a missing value, and
        ''' IgnoreCompare is applied to it.
        ''' </summary>
        <IgnoreCompare>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property ParameterGroup As Decimal?
        <Required>
        <MaxRangeDecimal(9)>
        Public Property ParameterGroupNode As Decimal?
        ''' <summary>
        ''' The two-argument range form is used here and on LifecycleVersion, unlike the
        ''' single-argument limits on the ids.
        ''' </summary>
        <MaxRangeDecimal(12, 4)>
        Public Property ParameterProfileVersion As Decimal?

        <MaxLength(20)> Public Property ShortDescription As String
        <MaxLength(80)> Public Property Description As String

        Public Property ValueF As Double? Implements IHasValues.ValueF
        Public Property ValueS As String Implements IHasValues.ValueS
        Public Property Unit As String Implements IHasValues.Unit

        <MaxLength(255)> Public Property StatusStyle1 As String
        Public Property ExecutionStartDate As DateTimeOffset? Implements IDTOWithExecDates.ExecutionStartDate
        Public Property ExecutionEndDate As DateTimeOffset? Implements IDTOWithExecDates.ExecutionEndDate

        <MaxRangeDecimal(12)>
        Public Property Executor As Decimal?
        <MaxRangeDecimal(12)>
        Public Property PlannedExecutor As Decimal?

        <UserNameAttribute>
        Public Property ExecutorUsername As String
        <UserNameAttribute>
        Public Property PlannedExecutorUsername As String
        Public Property ManuallyEntered As NullableBool
        Public Property AssignDate As DateTimeOffset?
        Public Property AssignedBy As Decimal?
        <UserNameAttribute>
        Public Property AssignedByUsername As String
        Public Property ManuallyAdded As NullableBool
        Public Property Format As String Implements IHasValues.Format
        Public Property ConfirmAssign As NullableBool
        Public Property AllowAnyParameter As NullableBool
        Public Property NeverCreateMethods As NullableBool
        ''' <summary>
        ''' Non-nullable and not serialized, so a deserialized instance keeps 0 here, while
        ''' DelayUnits is still written to and read from XML.
        ''' </summary>
        <YAXDontSerialize>
        <MaxRangeDecimal(3)>
        Public Property Delay As Decimal
        Public Property DelayUnits As DelayUnit
        <MaxRangeDecimal(3)>
        Public Property Reanalysis As Decimal?
        ''' <summary>
        ''' Excluded from XML, so it stays False after deserialization unless set afterwards.
        ''' </summary>
        <YAXDontSerialize>
        Public Property ReanalysisAllowed As Boolean

        <MaxLength(255)> Public Property LastComment As String
        Public Property Comment As String Implements IHasComment.Comment
        <MaxLength(2)> Public Property ParameterGroupClass As String

        <PreventCustomExport>
        Public Property LogHistory As NullableBool

        Public Property LifeCycle As Decimal?
        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        Public Property LifeCycleDescription As String

        ''' <summary>
        ''' Excluded from both XML and custom export; after deserialization it is 0.
        ''' </summary>
        <YAXDontSerialize>
        <PreventCustomExport>
        Public Property TransactionId As Long
        Public Property ModifyReason As String
        ''' <summary>
        ''' Looks only at ModifyReason, not at Comment or LastComment. For example, ModifyReason ""
        ''' or Nothing gives False, and " " gives True.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(ModifyReason)
            End Get
        End Property

        ''' <summary>
        ''' Always reports ParameterGroup; the setter drops its value, so neither assignment nor
        ''' deserialization can change the type.
        ''' </summary>
        Public Property ObjectType As ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.ParameterGroup
            End Get
            Set(ByVal value As ObjectType)
            End Set
        End Property
        ''' <summary>
        ''' String.Format writes a Nothing argument as an empty string, so a group without a
        ''' ShortDescription yields "".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", ShortDescription)
        End Function

        <YAXDontSerialize>
        Public Property Position As Integer

        ''' <summary>
        ''' Interpolation writes Nothing values as empty text. For example, SampleId 5,
        ''' ShortDescription "PH" and node 3 give "SC: 5 PG: PH PGNode: 3.", and with no SampleId
        ''' the result is "SC:  PG: PH PGNode: 3.".
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return $"SC: {SampleId} PG: {ShortDescription} PGNode: {ParameterGroupNode}."
        End Function

        ''' <summary>
        ''' Status is part of IDTOWithLifecycle together with LifecycleVersion, while
        ''' StatusDescription is a plain field.
        ''' </summary>
        Public Property StatusDescription As String
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

        Public Property AllowModify As AllowModify
        Public Property Active As NullableBool
    End Class
End Namespace

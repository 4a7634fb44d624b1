' Workflow transfer objects. WorkflowHeaderDTO carries the header fields, with length and range
' limits declared as attributes. WorkflowFullDTO adds attributes, info fields, info cards,
' lifecycle statuses, status transitions and access rights, and YAXLib attributes shape their XML
' form. EvaluateNestedTypes turns lazy sequences into lists before the object is used further.
' CreateWorkflowDTO carries the template, request and sample ids needed to create a workflow.
Imports System.ComponentModel.DataAnnotations
Imports YAXLib
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.WS.CoreInterfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model

	Public Class WorkflowFullDTO
		Inherits WorkflowHeaderDTO
		Implements IHasInfocardsAndAttributes, IEnumeratorEvaluator

		Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

		''' <summary>
		''' The property type is an interface, so the deserializer is told to build a concrete List.
		''' </summary>
		<YAXDeserializeInto(GetType(List(Of InfoFieldDTO)))>
		Public Property InfoFields As IEnumerable(Of InfoFieldDTO)

		Public Property InfoCards As IEnumerable(Of InfoCardFullDTO) Implements IHasInfocards.InfoCards

		''' <summary>
		''' Each item is written as a LifeCycleStatus element and read back into a List.
		''' </summary>
		<YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="LifeCycleStatus")>
		<YAXDeserializeInto(GetType(List(Of LifeCycleStatusDTO)))>
		Public Property Statuses As IEnumerable(Of LifeCycleStatusDTO)

		<YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="StatusTransition")>
		<YAXDeserializeInto(GetType(List(Of StatusTransitionDTO)))>
		Public Property StatusTransitions As List(Of StatusTransitionDTO)

		<YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
		<YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
		Public Property AccessRights As List(Of AccessRightDTO)

		''' <summary>
		''' Kept out of the XML form, so it is lost after a round trip through YAXLib.
		''' </summary>
		<YAXDontSerialize>
		Public Property TransactionId As Long

		''' <summary>
		''' Swaps each non-null Attributes, InfoFields and InfoCards sequence for a List, so later
		''' reads do not run the source query again. It then recurses into each info card. Null
		''' collections stay null.
		''' </summary>
		Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
			If Attributes IsNot Nothing Then
				Attributes = Attributes.ToList()
			End If
			If InfoFields IsNot Nothing Then
				InfoFields = InfoFields.ToList()
			End If
			If InfoCards IsNot Nothing Then
				InfoCards = InfoCards.ToList()
				' Runs after ToList, so the cards evaluated are the same instances now held in the
				' list.
				For Each i In InfoCards
					Call i.EvaluateNestedTypes()
				Next
			End If

		End Sub

	End Class

	Public Class WorkflowHeaderDTO
		Inherits HasComputedAllowModify
		Implements IDTOWithLifecycle, IHasId, IDTOWithExecDates, IAssignableToWorkspaceDTO

		Public Property ID As Decimal? Implements IHasId.ID

		<IgnoreCompare>
		<MaxLength(20)>
		Public Property ShortDescription As String

		<MaxLength(80)>
		Public Property Description As String

		Public Property CreatedOn As DateTimeOffset?

		<MaxLength(255)>
		Public Property StatusStyle1 As String

		<MaxRangeDecimal(10)>
		Public Property CreatedBy As Decimal?

		<UserName>
		Public Property CreatedByUsername As String
		Public Property ExecutionStartDate As DateTimeOffset? Implements IDTOWithExecDates.ExecutionStartDate
		Public Property ExecutionEndDate As DateTimeOffset? Implements IDTOWithExecDates.ExecutionEndDate
		Public Property LogHistory As NullableBool
		Public Property WorkflowTemplate As Decimal?
		Public Property WorkflowTemplateVersion As Decimal?

		<MaxLength(20)>
		Public Property WorkflowTemplateShortDescription As String

		<MaxLength(255)>
		Public Property ModifyReason As String

		''' <summary>
		''' True for any non-empty ModifyReason, including one made only of spaces.
		''' </summary>
		Public ReadOnly Property HasComments As Boolean
			Get
				Return Not String.IsNullOrEmpty(ModifyReason)
			End Get
		End Property

		<MaxLength(40)>
		Public Property LifeCycleDescription As String

		''' <summary>
		''' Reads always return ObjectType.Workflow, and the setter accepts a value but discards it.
		''' </summary>
		Public Property ObjectType As ObjectType
			Get
				Return ObjectType.Workflow
			End Get
			Set(value As ObjectType)

			End Set
		End Property

		''' <summary>
		''' For example, Description "Batch A" gives "WF: Batch A.", and a null Description gives
		''' "WF: .".
		''' </summary>
		Public Overrides Function GetIdentifier() As String
			Return $"WF: {Description}."
		End Function

		Public Overrides Function ToString() As String
			' Returns Description, or an empty string when it is null.
			Return String.Format("{0}", Description)
		End Function

		<MaxRangeDecimal(12, 0)>
		Public Property LifeCycle As Decimal?
		''' <summary>
		''' Shadows the base member, so code holding a base-type reference sees the base AllowModify
		''' and not this one.
		''' </summary>
		Public Shadows Property AllowModify As AllowModify
		Public Property StatusDescription As String

		Private _IsActive As NullableBool

		Public Property Active As NullableBool
			Get
				Return _IsActive
			End Get
			Set(value As NullableBool)
				_IsActive = value
			End Set
		End Property

		Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

		<MaxRangeDecimal(12, 4)>
		Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

		''' <summary>
		''' ID 42 gives 42, and a null ID gives 0. Assignments are ignored, so the value always
		''' follows ID.
		''' </summary>
		Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
			Get
				If Not ID.HasValue Then
					Return 0
				Else
					Return ID.Value
				End If
			End Get
			Set(Value As Decimal)

			End Set
		End Property

	End Class

	''' <summary>
	''' Unlike the header, its template and request ids are non-nullable, so they default to 0 when
	''' not set.
	''' </summary>
	Public Class CreateWorkflowDTO
		Public Property WorkflowTemplate As Decimal
		Public Property Request As Decimal
		Public Property Samples As List(Of Decimal)
	End Class

End Namespace

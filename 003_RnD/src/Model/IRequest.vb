' Describes a request: a root object built from a versioned request template, assignable to a
' workspace and carrying info cards, attributes and translations. It links to its samples and to
' child requests through read-only collections. Counts of assigned samples and child requests are
' reported as separate nullable values. FormulationMaterial uses a type from the FWB model
' namespace, and five generic dates sit beside the due and execution dates.
Imports System
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Model.BaseTypes
Imports RnD.Model.FWB
Imports RnD.Model.Interfaces

Namespace Model
	Public Interface IRequest
		Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, IRootId, ICustomisationObjectAssignableToWorkspace, ISynchronizable, IHasInfoCards, ICustomizationObjectWithTranslations, ICustomizationExportableObject, IHasAttributes

		ReadOnly Overloads Property ShortDescription As String
		Overloads Property Description As String
		ReadOnly Property RequestTemplate As decimal?
		ReadOnly Property RequestTemplateType As String
		ReadOnly Property RequestTemplateVersion As decimal?
		ReadOnly Property CreationDate As DateTimeOffset?
		ReadOnly Property SamplingDate As DateTimeOffset?
		ReadOnly Property CreatedById As decimal?
		ReadOnly Property CreatedByUsername As String
		ReadOnly Property FormulationMaterial As IFormulationMaterial
		ReadOnly Property StatusDescription As String
		ReadOnly Property AllowAnySampleType As String
		ReadOnly Property AllowNewSample As String
		ReadOnly Property LifeCycleDescription As String
		ReadOnly Property ResponsableForHandlingOfRequest As decimal?
		ReadOnly Property ResponsableForHandlingOfRequestUserName As String
		''' <summary>
		''' These counts are declared apart from Samples and ChildRequests, and nothing in the
		''' contract ties them to the sizes of those collections.
		''' </summary>
		ReadOnly Property NumberOfSamplesAssigned As decimal?
		ReadOnly Property NumberOfChildRequests As decimal?
		ReadOnly Property ObjectType As ObjectType
		ReadOnly Property AssignableRequestTypes As IReadOnlyCollection(Of String)
		Overloads ReadOnly Property AccessRight As AccessRight
		ReadOnly Overloads Property AccessRights As IReadOnlyCollection(Of IAccessRight)
		ReadOnly Overloads Property Attributes As IReadOnlyCollection(Of IAttribute)
		ReadOnly Property Samples As IReadOnlyCollection(Of ISample)
		''' <summary>
		''' Each child is itself an IRequest, so a request tree can be walked recursively through
		''' ChildRequests.
		''' </summary>
		ReadOnly Property ChildRequests As IReadOnlyCollection(Of IRequest)
		Property DueDate As DateTimeOffset?
		Overloads Property ExecutionStartDate As DateTimeOffset?
		Overloads Property ExecutionEndDate As DateTimeOffset?
		Property Date1 As DateTimeOffset?
		Property Date2 As DateTimeOffset?
		Property Date3 As DateTimeOffset?
		Property Date4 As DateTimeOffset?
		Property Date5 As DateTimeOffset?
		Property Priority As decimal?
		Property LabelFormat As String
		Property ModifyReason As String
		Property HasSample As Boolean
		Property HasAssignableSample As Boolean
		Property RequestClass As String
		ReadOnly Property HasFormulaWorkbench As NullableBool

	End Interface
End Namespace

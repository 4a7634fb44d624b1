Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query

Namespace Workflow
    ''' <summary>
    ''' This interface represents all calls for Workflow.
    ''' </summary>
    Public Interface IWorkflow

#Region "Get"


        ''' <summary>
        ''' aId is a non-nullable Decimal, so a caller cannot pass an absent id.
        ''' </summary>
        Function GetHeader(ByVal aId As Decimal) As WorkflowHeaderDTO

        ''' <summary>
        ''' Defaults: aIncludeCount False, workspaceIds Nothing, aFilterExpression Nothing. aSkip =
        ''' 0 with aTake = 25 gives the first 25 rows.
        ''' </summary>
        Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aLayoutFields As List(Of String), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, Optional ByVal aIncludeCount As Boolean = False, Optional ByVal workspaceIds As List(Of Decimal) = Nothing, Optional ByVal aFilterExpression As String = Nothing) As ODataWrapper(Of WorkflowFullDTO)

        ''' <summary>
        ''' Non-nullable id, unlike the worksheet and template GetFull, which take Decimal?.
        ''' </summary>
        Function GetFull(ByVal aId As Decimal) As WorkflowFullDTO

        ''' <summary>
        ''' Updates all standard attributes of the Workflow.
        ''' </summary>
        ''' <param name="aNewWorkflow">The to be updated Workflow</param>
        ''' <param name="aOldWorkflow">Workflow as it existed before the update</param>
        Sub UpdateStandardProperties(ByVal aNewWorkflow As WorkflowFullDTO, ByVal aOldWorkflow As WorkflowFullDTO)

        ''' <summary>
        ''' Decimal in and Decimal out. Nothing is not accepted.
        ''' </summary>
        Function GetUniqueId(ByVal aWorkflowId As Decimal) As Decimal

        Function GetWorkflowInfoCards(ByVal aId As Decimal) As IQueryable(Of InfoCardFullDTO)

        Function GetWorkflowInfoCardsLazy(ByVal aId As Decimal) As IQueryable(Of InfoCardFullDTO)

        ''' <summary>
        ''' Needs both the workflow id and the info card node number. The two Decimal arguments are
        ''' easy to swap.
        ''' </summary>
        Function GetWorkflowInfoFieldsLazy(ByVal aId As Decimal, ByVal aInfoCardNodeNumber As Decimal) As IQueryable(Of InfoFieldFullDTO)

#End Region

#Region "Update"
        ''' <summary>
        ''' Updates the Base and InfoFields of the selected Workflow.
        ''' </summary>
        ''' <param name="aNewWorkflow">The to be updated Workflow</param>
        ''' <param name="aOldWorkflow">Workflow as it existed before the update</param>
        Sub Update(ByVal aNewWorkflow As WorkflowFullDTO, ByVal aOldWorkflow As WorkflowFullDTO)
#End Region

        ''' <summary>
        ''' Takes no filters and returns IEnumerable, so any filtering after the call runs in
        ''' memory.
        ''' </summary>
        Function GetWorkflows() As IEnumerable(Of WorkflowHeaderDTO)

        ''' <summary>
        ''' This function return number of workflows
        ''' </summary>
        ''' <param name="aTaskFilters">Task filters</param>
        Function GetCount(aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aScannedElements() As Decimal, Optional ByVal aFilterExpression As String = Nothing) As Integer


        Function GetLazy(ByVal aId As Decimal) As WorkflowFullDTO

        ''' <summary>
        ''' Takes a dedicated CreateWorkflowDTO rather than a WorkflowFullDTO.
        ''' </summary>
        Function Create(ByVal aCreationObject As CreateWorkflowDTO) As WorkflowFullDTO

        ''' <summary>
        ''' Completes a Workflow with a certain Id and moves the task to the next
        ''' step. If no next step exists the Workflow is completed and the overall task
        ''' is finished.
        ''' </summary>
        ''' <param name="aWorkflowId">Identifier of the Workflow which should be completed.</param>
        Sub CompleteStep(ByVal aWorkflowId As Decimal)

        ''' <summary>
        ''' Retrieves all mandatory InfoFields of a Workflow for all InfoCards.
        ''' </summary>
        Function GetMandatoryInfoFields(aWorkflow As WorkflowFullDTO) As IEnumerable(Of InfoFieldFullDTO)

    End Interface
End Namespace

Imports RnD.Common
Imports RnD.Model

Namespace API.Procedures
  ''' <summary>
  ''' Workflow Procedures
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface IWorkflowProcedures

    ''' <summary>
    ''' Gets a Workflow By Id.
    ''' </summary>
    ''' <param name="aWorkflowId">The workflow id.</param>
    ''' <returns>The workflow if found, otherwise nothing.</returns>
    Function GetWorkflow(ByVal aWorkflowId As Nullable(Of Decimal)) As IWorkflow

    ''' <summary>
    ''' Gets the id of a Workflow based on its short-description
    ''' </summary>
    ''' <param name="aShortDescription">The short-description</param>
    ''' <returns>The id of the template if found, otherwise nothing.</returns>
    Function GetWorkflowTemplateId(ByVal aShortDescription As String) As Nullable(Of Decimal)

    ''' <summary>
    ''' Gets a Workflow By ShortDescription
    ''' </summary>
    ''' <param name="aWorkflowShortDescription">The workflow to fetch.</param>
    ''' <returns>The Workflow object when found, otherwise nothing.</returns>
    Function GetWorkflow(ByVal aWorkflowShortDescription As String) As IWorkflow

    ''' <summary>
    ''' Gets all the mandatory Info Fields for specific Workflow and its ShortDescription
    ''' </summary>
    ''' <param name="aWorkflowShortDescription">The workflow short description</param>
    ''' <returns>A list of Info Fields</returns>
    ''' <remarks></remarks>
    Function GetWorkflowMandatoryInfoFields(ByVal aWorkflowShortDescription As String) As List(Of IInfoField)

    ''' <summary>
    ''' Gets all the mandatory Info Fields for specific Workflow and its ID
    ''' </summary>
    ''' <param name="aWorkflowId">The workflow ID</param>
    ''' <returns>A list of Info Fields</returns>
    ''' <remarks></remarks>
    Function GetWorkflowMandatoryInfoFields(ByVal aWorkflowId As Nullable(Of Decimal)) As List(Of IInfoField)

    ''' <summary>
    ''' Creates a new workflow by its shortdescription.
    ''' </summary>
    ''' <param name="aShortDescription">The shortdescription.</param>
    ''' <returns>The created workflow.</returns>
    Function CreateWorkflow(ByVal aShortDescription As String) As IWorkflow

    ''' <summary>
    ''' Creates a new workflow by providing the id of the workflowtemplate the workflow will be based on.
    ''' </summary>
    ''' <param name="aWorkflowTemplate">The ID of the workflow type.</param>
    ''' <param name="aWorkflowTemplateVersion">The version of the workflow type.</param>
    ''' <returns>The newly created workflow.</returns>
    ''' <remarks></remarks>
    Function CreateWorkflow(ByVal aWorkflowTemplate As Nullable(Of Decimal),
                            ByVal aWorkflowTemplateVersion As Nullable(Of Decimal)) As IWorkflow

    ''' <summary>
    ''' Changes the status of an workflow and executes an optional comment text
    ''' </summary>
    ''' <param name="aWorkflow">The workflow for which the status is to be changed</param>
    ''' <param name="aStatusId">The id of the new status for the workflow</param>
    ''' <remarks></remarks>
    Sub ChangeStatus(ByVal aWorkflow As IWorkflow, ByVal aStatusId As Decimal)

  End Interface
End Namespace

' Lists, assigns and deletes the attributes of a workflow, one AttributeDTO at a time, or updates
' them in a batch from new and old workflows.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Workflow
    Public Interface IWorkflowAttributes
        ''' <summary>
        ''' Returns IQueryable, so a caller can add filters before the query runs.
        ''' </summary>
        Function GetHeaders(ByVal aWorkflowId As Decimal?) As IQueryable(Of AttributeDTO)

        Sub AssignAttribute(ByVal aAttributeDTO As AttributeDTO)

        Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO)

        Sub UpdateAttributes(ByVal aNewWorkflow As WorkflowFullDTO, ByVal aOldWorkflow As WorkflowFullDTO)

    End Interface
End Namespace

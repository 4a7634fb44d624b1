' Reads the access rights of a workflow, whose id may be Nothing, and saves them from a pair of
' new and old workflow DTOs.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Workflow
    Public Interface IWorkflowAccessRights

        Function GetHeaders(ByVal aWorkflowId As Decimal?) As IEnumerable(Of AccessRightDTO)

        Sub UpdateAccessRights(ByVal aNewWorkflow As WorkflowFullDTO, ByVal aOldWorkflow As WorkflowFullDTO)

    End Interface
End Namespace

Imports RnD.BusinessLayer.Interfaces.Model

Namespace Workflow
    ''' <summary>
    ''' Ids of the workflow, the info card and the node are all nullable, so Nothing is accepted by
    ''' the types.
    ''' </summary>
    Public Interface IWorkflowInfoCardAccessRights

        ''' <summary>
        ''' Returns all headers for the selected Workflow InfoCard
        ''' </summary>
        ''' <param name="aWorkflowId">Identifier of Workflow</param>
        ''' <param name="aInfoCardId">Identifier of Workflow InfoCard</param>
        ''' <param name="aInfoCardNode">Identifier of Workflow InfoCard Node</param>
        ''' <returns>Collection of Workflow InfoCard AccessRights</returns>
        Function GetHeaders(ByVal aWorkflowId As Decimal?, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNode As Decimal?) As IEnumerable(Of AccessRightDTO)


        ''' <summary>Saves the access rights: the new list against the old one.</summary>
        Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As Global.RnD.Model.EF.RndvWfIc)

    End Interface
End Namespace

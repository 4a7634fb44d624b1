' Reads and updates the access rights attached to a workflow, building on the shared AccessRights
' base class for mapping and persistence. GetHeaders merges stored access-right rows with ones
' added to the context but not yet saved, then maps them to DTOs. UpdateAccessRights compares the
' new and old DTO lists and, only when a change is detected, loads the workflow entity and hands
' both lists to the inherited SetAccessRights.
Imports System.Data.Entity
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Workflow
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports PostSharp.Patterns.Diagnostics

Namespace Workflow
    Public Class WorkflowAccessRights : Inherits AccessRight.AccessRights : Implements IWorkflowAccessRights

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        <Log>
        Public Function GetHeaders(ByVal aWorkflowId? As Decimal) As IEnumerable(Of BusinessLayer.Interfaces.Model.AccessRightDTO) Implements IWorkflowAccessRights.GetHeaders
            ' This query reads only what is in the database, so rows added in the current unit of
            ' work are missing until the change-tracker merge below.
            Dim lWorkflowAccessRights = Session.Context.RndvWfAc.Where(Function(lAr) lAr.WF = aWorkflowId).ToList()

            'in case of new entity added, but not yet saved
            lWorkflowAccessRights.AddRange(Session.Context.ChangeTracker.Entries() _
                                              .Where(Function(x) x.State = EntityState.Added) _
                                              .Select(Function(x) x.Entity) _
                                              .OfType(Of RndvWfAc) _
                                              .Where(Function(x) x.WF = aWorkflowId) _
                                              .ToList())

            ' MapEntitites is inherited and turns the combined stored and pending entities into
            ' DTOs.
            Return MapEntitites(lWorkflowAccessRights)
        End Function

        <Log>
        Public Sub UpdateAccessRights(ByVal aNewWorkflow As BusinessLayer.Interfaces.Model.WorkflowFullDTO, ByVal aOldWorkflow As BusinessLayer.Interfaces.Model.WorkflowFullDTO) Implements IWorkflowAccessRights.UpdateAccessRights
            ' Update runs only when the inherited CheckAndSetNestedProperty returns True.
            If CheckAndSetNestedProperty(aNewWorkflow.AccessRights, aOldWorkflow.AccessRights) Then
                ' When both lists are Nothing, there is nothing to write, so Update is skipped.
                If aNewWorkflow.AccessRights IsNot Nothing OrElse aOldWorkflow.AccessRights IsNot Nothing Then
                    Update(aNewWorkflow.AccessRights, aOldWorkflow.AccessRights, aNewWorkflow.ID)
                End If
            End If
        End Sub

        <Log>
        Private Sub Update(ByVal aNewAccessRightDtos As List(Of BusinessLayer.Interfaces.Model.AccessRightDTO), ByVal aOldAccessRightDtos As List(Of BusinessLayer.Interfaces.Model.AccessRightDTO), ByVal aWorkflowId? As Decimal)
            ' The workflow must exist before its access rights are touched; if the lookup fails, a
            ' BusinessException is raised and nothing is changed.
            Dim lWorkflow = Session.Context.RndvWf.FindFast(Session.Context, aWorkflowId)
            If lWorkflow Is Nothing Then Throw New BusinessException(GetTranslatedException("WorkflowAccessRigths"))

            SetAccessRights(aNewAccessRightDtos, aOldAccessRightDtos, lWorkflow)
        End Sub

    End Class
End Namespace

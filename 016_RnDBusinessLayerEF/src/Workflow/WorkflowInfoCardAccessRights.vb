' Manages the access rights attached to a workflow info card by building on the shared
' access-right logic. Update checks the parent info card entity and hands the new and previous
' rights to the base SetAccessRights. GetHeaders gathers the rights for one workflow, info card
' and node. It merges the saved rows with rows added in the same session but not yet saved, then
' maps them to DTOs.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Workflow
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Workflow
    Public Class WorkflowInfoCardAccessRights : Inherits AccessRight.AccessRights
        Implements IWorkflowInfoCardAccessRights

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Overloads Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As RndvWfIc) Implements IWorkflowInfoCardAccessRights.Update
            ' A missing info card entity stops the update with a BusinessException.
            If aParentEntity Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("InfoCardAccessRights"), aParentEntity?.DESCRIPTION))
            ' A null old list is passed on as an empty list.
            SetAccessRights(aNewAccessRightDtos, If(aOldAccessRightDtos, New List(Of AccessRightDTO)), aParentEntity)
        End Sub

        Public Function GetHeaders(aWorkflowId As Decimal?, aInfoCardId As Decimal?, aInfoCardNode As Decimal?) As IEnumerable(Of AccessRightDTO) Implements IWorkflowInfoCardAccessRights.GetHeaders
            Dim lARs, lAddedList As List(Of RndvWfIcAc)
            lARs = Session.Context.RndvWfIcAc.Where(Function(lAr) lAr.WF = aWorkflowId AndAlso lAr.IC = aInfoCardId AndAlso lAr.ICNODE = aInfoCardNode).ToList()
            ' The database query cannot see entities added in this session but not yet saved, so
            ' they are read from the change tracker. Each id must have a value here, because Value
            ' is read.
            lAddedList = Session.Context.ChangeTracker.Entries().Where(Function(x) x.State = EntityState.Added).Select(Function(x) x.Entity).OfType(Of RndvWfIcAc)().Where(Function(x) x.WF = aWorkflowId.Value AndAlso x.IC = aInfoCardId.Value AndAlso x.ICNODE = aInfoCardNode.Value).ToList()
            lARs.AddRange(lAddedList)

            Return MapEntitites(lARs)
        End Function
    End Class
End Namespace

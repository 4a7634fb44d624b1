' Lists a workspace's access-right entries as DTOs and applies changes to them. The inherited
' AccessRights base does the mapping and the writing. Reads filter the RndvWpAc view by workspace
' id. Updates first load the workspace entity, then pass it to SetAccessRights together with the
' new and old lists.
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.ResourceManagers

Namespace Workspace
    Public Class WorkspaceAccessRights
        Inherits AccessRights
        Implements IWorkspaceAccessRights

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "IWorkspaceAccessRightsBLI"

        ''' <summary>
        ''' Get the Wp Access rights
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetHeaders(aId As Decimal?) As List(Of AccessRightDTO) Implements IWorkspaceAccessRights.GetHeaders
            ' Only rows for this workspace whose UP is greater than -1 are kept, so UP values of
            ' -1 or lower never reach the caller. The Select returns each row unchanged, and
            ' ToList runs the query before MapEntitites maps the rows.
            Dim lAccessRights = Session.Context.RndvWpAc.Where(Function(lAr) lAr.WP = aId AndAlso lAr.UP > -1).
                                                         Select(Function(lAr) lAr).ToList()
            Return MapEntitites(lAccessRights)
        End Function

        ''' <summary>
        ''' Update the Wp Access rights
        ''' </summary>
        ''' <param name="aNewAccessRights"></param>
        ''' <param name="aOldAccessRights"></param>
        ''' <param name="aId"></param>
        ''' <remarks></remarks>
        Friend Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?) Implements IWorkspaceAccessRights.Update
            ' The workspace must exist before any rights are written. A missing id stops the call
            ' here with a translated BusinessException, and nothing is changed.
            Dim lWpEntity = Session.Context.RndvWp.FindFast(Session.Context, aId)
            If IsNothing(lWpEntity) Then
                Throw New BusinessException(String.Format(GetTranslatedException("WorkspaceAccessRights")))
            End If
            ' Both lists and the loaded entity go to the base class, which performs the actual
            ' change.
            SetAccessRights(aNewAccessRights, aOldAccessRights, lWpEntity)
        End Sub

#End Region

#Region "Methods"

#End Region

    End Class
End Namespace

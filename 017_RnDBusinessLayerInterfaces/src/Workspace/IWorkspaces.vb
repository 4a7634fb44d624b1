Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Workspace
    ''' <summary>
    ''' This interface represents all calls for Workspace.
    ''' </summary>
    Public Interface IWorkspaces


        ''' <summary>
        ''' Returns a limited headers ‘WorkspaceHeaderDTO’ for all Workspace.
        ''' </summary>
        ''' <returns>Returns IQueryable of ‘WorkspaceHeaderDTO’.</returns>
        Function GetHeaders() As IQueryable(Of WorkspaceHeaderDTO)

        ''' <summary>
        ''' Returns all limited headers ‘WorkspaceHeaderDTO’ for all Workspace.
        ''' </summary>
        ''' <returns>Returns IQueryable of ‘WorkspaceHeaderDTO’.</returns>
        Function GetAllHeaders() As IQueryable(Of WorkspaceHeaderDTO)

        ''' <summary>
        ''' Returns a limited headers ‘WorkspaceHeaderDTO’ for the Workspace of which the shortdescription is like provided aDescription
        ''' </summary>
        ''' <param name="aDescription">ShortDescription of the Workspace</param>
        ''' <returns>Returns IQueryable of ‘WorkspaceHeaderDTO’.</returns>
        Function GetHeaders(ByVal aDescription As String) As IQueryable(Of WorkspaceHeaderDTO)

        ''' <summary>
        ''' Returns a limited header ‘WorkspaceHeaderDTO’.
        ''' </summary>
        ''' <param name="aWorkspaceId">Identifier of the Workspace, requested by user.</param>
        ''' <returns>Returns a limited header ‘WorkspaceHeaderDTO’.</returns>
        Function GetHeader(ByVal aWorkspaceId As Decimal) As WorkspaceHeaderDTO

        ''' <summary>
        ''' Returns a ‘WorkspaceFullDTO’ with supporting lists.
        ''' </summary>
        ''' <returns>Returns a ‘WorkspaceFullDTO’.</returns>
        Function GetEmpty() As WorkspaceFullDTO

        ''' <summary>
        ''' Creates a new Workspace Object.
        ''' </summary>
        ''' <param name="aWorkspace">The to be created Workspace Object.</param>
        Sub CreateWorkspace(ByRef aWorkspace As WorkspaceFullDTO)

        ''' <summary>
        ''' Creates a new Workspace Object.
        ''' </summary>
        Sub CreateWorkspace(aShortDescription As String, Optional aLifeCycleId As Decimal? = Nothing, Optional aLifecycleVersion As Decimal? = Nothing)

        ''' <summary>
        ''' Assigns one or more Objects to a Workspace.
        ''' </summary>
        ''' <param name="aWorkSpaceId">Identifier of the Workspace to assign this objects.</param>
        ''' <param name="aDTOInstances">A list of basic object informations, IAssignableToWorkspaceDTO,to assign.</param>
        ''' <returns>Returns an AssignObjectsResultDTO, which has lists of objects that has been assigned.</returns>
        Function AssignToWorkspace(ByVal aWorkSpaceId As Decimal, ByVal aDTOInstances As List(Of IAssignableToWorkspaceDTO)) As AssignObjectsResultDTO

        ''' <summary>
        ''' Returns the full object ‘WorkspaceFullDTO’ for selected Workspace.
        ''' </summary>
        ''' <param name="aWorkspaceId">Identifier of the Workspace, requested by user.</param>
        ''' <returns>Returns the full object ‘WorkspaceFullDTO’ for selected Workspace.</returns>
        Function GetFull(aWorkspaceId As Decimal) As WorkspaceFullDTO

        ''' <summary>
        ''' Assigns one or more Objects to a Workspace.
        ''' </summary>
        ''' <param name="aWorkspaceId">Identifier of the Workspace to assign this objects.</param>
        ''' <param name="aDtOs">A list of string to assign which is a combination of DatabaseKey/Version/ObjectType.</param>
        ''' <returns>Returns an AssignObjectsResultDTO, which has lists of objects that has been assigned.</returns>
        Function AssignToWorkspace(ByVal aWorkspaceId As Decimal, ByVal aDtOs As List(Of String)) As AssignObjectsResultDTO

        ''' <summary>
        ''' Removes one or more assigned Objects from a Workspace.
        ''' </summary>
        ''' <param name="aWorkspaceId">Identifier of the Workspace to assign this objects.</param>
        ''' <param name="aDtOs">List of strings to remove which is a combination of DatabaseKey/Version/ObjectType</param>
        Sub RemoveFromWorkspace(aWorkspaceId As Decimal, ByVal aDtOs As List(Of String))

        ''' <summary>
        ''' Removes one or more assigned Objects from a Workspace.
        ''' </summary>
        ''' <param name="aWorkspaceId">Identifier of the Workspace to assign this objects.</param>
        ''' <param name="aDTOInstances">A list of basic object informations, IAssignableToWorkspaceDTO,to remove.</param>
        Sub RemoveFromWorkspace(aWorkspaceId As Decimal, ByVal aDTOInstances As List(Of IAssignableToWorkspaceDTO))

        ''' <summary>
        ''' Updates selected Workspace.
        ''' </summary>
        ''' <param name="lNewWorkspace">To be updated Workspace.</param>
        ''' <param name="lOldWorkspace">Workspace as it existed before the update.</param>
        Sub UpdateWorkspaces(lNewWorkspace As WorkspaceFullDTO, lOldWorkspace As WorkspaceFullDTO)

        ''' <summary>
        ''' Transfers all workspace entities (except Material (Recipe))
        ''' </summary>
        ''' <param name="aWorkspace">Id of the workspace</param>
        Sub TransferEntities(ByVal aWorkspace As Decimal)

        ''' <summary>
        ''' Deactivates an given workspace.
        ''' The DectivateEntity() for all objects of the workspace will be executed.
        ''' </summary>
        ''' <param name="aWorkspace">Id of the workspace to be deactivated</param>
        Sub DeactivateWorkspace(ByVal aWorkspace As Decimal)

        ''' <summary>
        ''' Reactivates an previously deactivated workspace.
        ''' The reactivation will set the status of the workspace and all previously deactivated objects of the workspace to released.
        ''' The reactivation of inner objects will be done silent. Errors will be ignored to assure that the workspace will be reopend.
        ''' </summary>
        ''' <param name="aWorkspace">Id of the workspace to be reactivated</param>
        Sub ReactivateWorkspace(ByVal aWorkspace As Decimal)
        
        ''' <summary>
        ''' Takes no arguments, so the list is not narrowed to a workspace or a description. The
        ''' element type comes from Common.Model, not from the imported
        ''' RnD.BusinessLayer.Interfaces.Model, which is why it is fully qualified.
        ''' </summary>
        Function GetAvailableWorkspaceDropdownElements() As List(Of Global.RnD.Common.Model.WorkspaceDropdownObjectDTO)

    End Interface

End Namespace

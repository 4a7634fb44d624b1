' Workspace API for creating, fetching, updating and deleting workspaces, assigning or removing
' items, and managing attributes. Most operations come in pairs that address the workspace either
' by short description or by decimal id. Assign and remove are further split by item type, so each
' has four overloads.
Namespace API.Procedures
  Public Interface IWorkspaceProcedures
    ''' <summary>
    ''' Lifecycle id and version are optional and default to Nothing. This is a Sub that returns no
    ''' workspace, so use GetWorkspace to obtain the created one.
    ''' </summary>
    Sub CreateWorkspace(ByVal aShortDescription As String, Optional aLifeCycleId As Nullable(Of Decimal) = Nothing, Optional aLifecycleVersion As Nullable(Of Decimal) = Nothing)
    Function GetWorkspace(ByVal aWorkspaceId As Decimal) As Model.IWorkspace
    Function GetWorkspace(ByVal aWorkspaceShortDescription As String) As Model.IWorkspace
    Sub DeleteWorkspace(ByVal aWorkspaceShortDescription As String)
    Sub DeleteWorkspace(ByVal aWorkspaceId As Decimal)
    ''' <summary>
    ''' The items are either customisation objects assignable to a workspace or Common
    ''' IAssignableToWorkspace objects. RemoveFromWorkspace uses the same split.
    ''' </summary>
    Sub AssignToWorkspace(ByVal aWorkspaceShortDescription As String, ByVal aItems As List(Of Model.BaseTypes.ICustomisationObjectAssignableToWorkspace))
    Sub AssignToWorkspace(ByVal aWorkspaceId As Decimal, ByVal aItems As List(Of Model.BaseTypes.ICustomisationObjectAssignableToWorkspace))
    Sub AssignToWorkspace(ByVal aWorkspaceShortDescription As String, ByVal aItems As List(Of Common.Interfaces.IAssignableToWorkspace))
    Sub AssignToWorkspace(ByVal aWorkspaceId As Decimal, ByVal aItems As List(Of Common.Interfaces.IAssignableToWorkspace))
    Sub RemoveFromWorkspace(ByVal aWorkspaceShortDescription As String, ByVal aItems As List(Of Model.BaseTypes.ICustomisationObjectAssignableToWorkspace))
    Sub RemoveFromWorkspace(ByVal aWorkspaceId As Decimal, ByVal aItems As List(Of Model.BaseTypes.ICustomisationObjectAssignableToWorkspace))
    Sub RemoveFromWorkspace(ByVal aWorkspaceShortDescription As String, ByVal aItems As List(Of Common.Interfaces.IAssignableToWorkspace))
    Sub RemoveFromWorkspace(ByVal aWorkspaceId As Decimal, ByVal aItems As List(Of Common.Interfaces.IAssignableToWorkspace))
    ''' <summary>
    ''' Takes the whole workspace object rather than an id or a short description.
    ''' </summary>
    Sub UpdateWorkspace(ByVal aWorkspace As Model.IWorkspace)
    Sub AssignAttribute(ByVal aWorkspace As Model.IWorkspace, ByVal aAttribute As Model.IAttribute)
    Sub RemoveAttribute(ByVal aWorkspace As Model.IWorkspace, ByVal aAttribute As Model.IAttribute)
  End Interface
End Namespace

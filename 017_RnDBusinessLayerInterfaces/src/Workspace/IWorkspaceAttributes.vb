' Lists, assigns and deletes workspace attributes; unlike the workflow and worksheet attribute
' interfaces, it has no batch update from new and old DTOs.
Namespace Workspace
    Public Interface IWorkspaceAttributes

        Function GetHeaders(ByVal aWorkspaceId As Decimal?) As IQueryable(Of Model.AttributeDTO)
        Sub AssignAttribute(ByVal aAttributeDTO As Model.AttributeDTO)
        Sub DeleteAttribute(ByVal aAttributeDTO As Model.AttributeDTO)

    End Interface
End Namespace

' Declares a queryable of task-definition headers for a task type, and an authorization check for
' that type through a supplied IAuthorization.
Imports RnD.BusinessLayer.Interfaces.Authorize
Imports RnD.BusinessLayer.Interfaces.Model

Namespace TaskDefinition
    Public Interface ITaskDefinitions

        Function GetHeaders(ByVal aTaskType As String) As IQueryable(Of TaskDefinitionHeaderDTO)
        Sub CheckFeatureAuthorization(ByVal aAuthorizer As IAuthorization, ByVal aTaskType As String)
    End Interface
End Namespace

' Declares the lifecycle of task definitions: creation, lookup by task type and id or by id and
' version, new and editable versions, and updates from a pair of new and old DTOs. It also covers
' task and user preferences, queryable listings and personal tasks. GetTasks composes with OData
' query options.
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace TaskDefinition
    Public Interface ITaskDefinition
        Function CreateTaskDefinition() As TaskDefinitionHeaderDTO
        ''' <summary>
        ''' The first argument's type chooses the overload. A String selects this type-and-id form,
        ''' and a Decimal selects the id-and-version form below; GetHeader follows the same pattern.
        ''' </summary>
        Function GetFull(ByVal aTaskType As String, ByVal aTaskId As Decimal) As TaskDefinitionFullDTO
        Function GetFull(ByVal aTaskId As Decimal, ByVal aTaskVersion As Decimal) As TaskDefinitionFullDTO
        Function GetHeader(ByVal aTaskType As String, ByVal aTaskId As Decimal) As TaskDefinitionHeaderDTO
        Function GetHeader(ByVal aTaskId As Decimal, ByVal aTaskVersion As Decimal) As TaskDefinitionHeaderDTO
        Function GetActiveVersion(ByVal aTaskType As String, ByVal aTaskId As Decimal) As TaskDefinitionHeaderDTO
        Function GetTaskTypes() As List(Of TaskTypeDTO)
        Sub UpdateTaskDefinition(ByVal aNewtaskDefinition As TaskDefinitionFullDTO, ByVal aOldtaskDefinition As TaskDefinitionFullDTO)
        Sub CleanTaskDefinitionColumnId(ByVal aNewTaskDefinition As TaskDefinitionFullDTO)
        Function CreateNewVersion(ByVal aId As Decimal?, ByVal aVersion As Decimal?) As TaskDefinitionFullDTO
        Function GetEditableVersion(ByVal aId As Decimal?) As TaskDefinitionFullDTO
        Function GetTaskPreferenceConfiguration(ByVal aTaskType As String) As TaskPreferenceConfigurationDTO
        ''' <summary>
        ''' Unlike GetTaskPreferenceConfiguration, this narrows the result to one task id, one
        ''' version and a named preference.
        ''' </summary>
        Function GetUserTaskPreferenceConfiguration(ByVal aTaskType As String, aTaskId As Decimal, aTaskVersion As Decimal, prefName As String) As UserTaskPreferenceConfigurationDTO
        Sub SaveUserTaskPreferences(ByVal aUserTaskPreference As UserTaskPreferenceDTO)
        Function GetTasks(ByVal aOqo As ODataQueryOptions(Of TaskDefinitionHeaderDTO)) As IQueryable(Of TaskDefinitionHeaderDTO)
        Function GetSchTasks() As IQueryable(Of TaskDefinitionHeaderDTO)
        Function TaskHasShortcuts(aTaskId As Decimal) As Boolean
        ''' <summary>
        ''' Saves a whole full DTO, while DeletePersonalTask needs only the task id.
        ''' </summary>
        Sub SaveAsPersonalTask(aTaskDefinition As TaskDefinitionFullDTO)
        Sub DeletePersonalTask(ByVal aTaskId As Decimal)
    End Interface
End Namespace

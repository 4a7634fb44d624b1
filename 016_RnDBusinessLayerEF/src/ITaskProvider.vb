''' <summary>
''' Lists the active tasks of one task type.
''' </summary>
Public Interface ITaskProvider
    Function GetActiveTasksForTaskType(ByVal aTaskType As String) As IEnumerable(Of TaskForTaskPreferenceDTO)
End Interface

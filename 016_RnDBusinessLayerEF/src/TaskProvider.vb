' Returns the active tasks of one task type as identifier and short-description pairs, read from a
' queryable source passed in at construction.
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Microsoft.Tasks

Public Class TaskProvider
    Implements ITaskProvider

    Private mTasks As IQueryable(Of RndvTk)

    Public Sub New(aTasks As IQueryable(Of RndvTk))
        mTasks = aTasks
    End Sub

    Public Function GetActiveTasksForTaskType(aTaskType As String) As IEnumerable(Of TaskForTaskPreferenceDTO) Implements ITaskProvider.GetActiveTasksForTaskType
        ' The query is returned without being enumerated, so it runs against the source each time
        ' the caller enumerates it.
        Return mTasks.Where(Function(task) task.TK_TP = aTaskType AndAlso task.ACTIVE = NullableBool.True).Select(Function(task) New TaskForTaskPreferenceDTO() With {.ID = task.TK, .ShortDescription = task.SHORT_DESC})
    End Function

End Class

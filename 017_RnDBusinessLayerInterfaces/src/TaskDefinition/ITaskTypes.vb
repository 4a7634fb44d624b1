' Declares request-class task-type maintenance from old and new lists, the create and list
' task-type names for each request class, and a listing of all task types.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace TaskDefinition
    Public Interface ITaskTypes
        Sub MaintainRequestClassTaskTypes(ByVal oldItems As List(Of RequestClassDTO), ByVal newItems As List(Of RequestClassDTO))
        Function GetRequestClassCreateTaskType(item As RequestClassDTO) As String
        Function GetRequestClassListTaskType(item As RequestClassDTO) As String
        Function GetAllTaskTypes() As IEnumerable(Of TaskTypeDTO)
    End Interface
End Namespace

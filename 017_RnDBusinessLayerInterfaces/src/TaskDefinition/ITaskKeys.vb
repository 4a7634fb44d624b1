' Declares task-key operations. They list the keys of a task version with or without a task type,
' and read the key configuration for a task type with an optional template that defaults to an
' empty string. They also produce an empty key, run a default-value custom function by name, and
' serve multi-column value-list metadata and filtering.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace TaskDefinition
    Public Interface ITaskKeys
        Function GetAll(ByVal aTaskType As String, ByVal aTaskID As Decimal, ByVal aVersion As Decimal) As List(Of TaskKeyDTO)
        Function GetAllForConfigurational(ByVal aTaskID As Decimal, ByVal aVersion As Decimal) As List(Of TaskKeyDTO)

        Function GetTaskKeyConfiguration(ByVal aTaskType As String, Optional ByVal aTemplate As String = "") As TaskKeyConfigurationDTO

        Function GetEmptyTaskKey() As TaskKeyDTO
        Function ExecuteDefaultValueCustomFunction(ByVal lCustomFunctionName As String) As String
        Function GetFilteredValueListMetadata(ByVal aColumnType As String, ByVal aColumnID As String) As MultiColumnValueListDTO
        Function GetFilteredValueList(apostData As MultiColumnHelperDTO) As MultiColumnValueListDTO
        ''' <summary>
        ''' Sets the key's TaskKeyDependencies to the keys of the list that its SQL statement refers to.
        ''' </summary>
        Sub AddTaskKeyDependencies(aTaskKey As TaskKeyDTO, aTaskKeysList As List(Of TaskKeyDTO))
    End Interface
End Namespace

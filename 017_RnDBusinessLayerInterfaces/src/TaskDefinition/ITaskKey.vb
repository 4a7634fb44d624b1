' Declares value-list lookups for task key columns, each narrowed by a filter string and paged by
' skip and take. A lookup goes by column type and id, by a raw SQL query, or by the full task,
' column, sequence and ValueListType context.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace TaskDefinition
    Public Interface ITaskKey
        Function GetValueListForColumn(ByVal aColumnType As String, ByVal aColumnId As String, ByVal aFilter As String, aSkip As Integer, aTake As Integer) As TaskKeyValueListDTO
        Function GetSqlValueList(ByVal aSqlQuery As String, ByVal aFilter As String, aSkip As Integer, aTake As Integer) As TaskKeyValueListDTO
        Function GetValueList(ByVal aTaskType As String, ByVal aTaskID As String, ByVal aTaskVersion As Nullable(Of Decimal), ByVal aColumnType As String, ByVal aColumnId As String, ByVal aSequence As Decimal, ByVal aValueListType As ValueListType, ByVal aFilter As String, ByVal aSkip As Integer, ByVal aTake As Integer) As TaskKeyValueListDTO
    End Interface

End Namespace

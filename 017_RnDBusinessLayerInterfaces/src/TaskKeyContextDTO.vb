' Holds one task key's sequence, column ID, column type, short description and value, all as
' strings that the constructor sets.
Imports RnD.Common.Enums

Public Class TaskKeyContextDTO
    Public TaskKeySequence As String
    Public TaskKeyColumnId As String
    Public TaskKeyShortDescription As String
    Public TaskKeyColumnType As String
    Public TaskKeyValue As String

    ''' <summary>
    ''' Arguments arrive in this order: sequence, column ID, column type, value, task ID and task
    ''' version, with the short description last.
    ''' </summary>
    Public Sub New(aTaskKeySequence As String, aTaskKeyColumnId As String, aTaskKeyColumnType As String, aTaskKeyValue As String, aTaskId As String, aTaskVersion As String, aTaskKeyShortDescription As String)
        Me.TaskKeySequence = aTaskKeySequence
        Me.TaskKeyColumnId = aTaskKeyColumnId
        Me.TaskKeyColumnType = aTaskKeyColumnType
        Me.TaskKeyShortDescription = aTaskKeyShortDescription
        Me.TaskKeyValue = aTaskKeyValue
    End Sub
End Class

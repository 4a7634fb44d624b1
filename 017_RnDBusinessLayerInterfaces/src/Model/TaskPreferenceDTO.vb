Namespace Model
''' <summary>
''' Task and TaskVersion together name the owning task version.
''' </summary>
Public Class TaskPreferenceDTO
    Public Property Name As String
    Public Property Value As String
    Public Property Sequence As Decimal
    Public Property Task As Decimal
    Public Property TaskVersion As Decimal
    Public Property DisplayedValue As String
    Public Property DisplayedName As String
    ''' <summary>
    ''' Set on the copies of a task's preferences that are stored against a personal copy of the task.
    ''' </summary>
    Public Property IsPersonalPreference As Boolean
End Class
End Namespace

Namespace Model
Public Class TaskReportDTO
    Public Property ID As Decimal
    Public Property Version As Decimal
    Public Property ReportType As String
    Public Property ShortDescription As String
    Public Property Description As String
    Public Property Sequence As Decimal
    Public Property Task As Decimal
    Public Property TaskVersion As Decimal
    ''' <summary>
    ''' Visible is a String, not a Boolean, so compare its text rather than casting it.
    ''' </summary>
    Public Property Visible As String
    ''' <summary>
    ''' Set on the copies of a task's reports that are stored against a personal copy of the task.
    ''' </summary>
    Public Property IsPersonalReport As Boolean
End Class
End Namespace

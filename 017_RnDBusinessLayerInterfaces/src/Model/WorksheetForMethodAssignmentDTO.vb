Namespace Model
    ''' <summary>
    ''' Class represents worksheet data needed for assignment
    ''' </summary>
    Public Class WorksheetForMethodAssignmentDTO

        Public Property Id As Decimal

        Public Property ShortDescription As String

        Public Property WorksheetTypeShortDescription As String

        Public Property Status As String

        Public Property TotalSlots As Decimal

        ''' <summary>
        ''' Integer here but Decimal for TotalSlots, so convert before comparing or subtracting.
        ''' </summary>
        Public Property FreeSlots As Integer

    End Class
End Namespace

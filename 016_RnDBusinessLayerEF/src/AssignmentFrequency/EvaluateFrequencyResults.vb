' Holds the outcome of a frequency evaluation: whether assignment is due, and the last-schedule
' date to record.
Namespace AssignmentFrequency
    Public Class EvaluateFrequencyResults
        Public Property LastScheduled As DateTimeOffset?

        Public Property LastValue As String

        Public Property EvaluationResult As Boolean

        Public Property LastCount As Decimal

    End Class
End Namespace

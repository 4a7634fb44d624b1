' Helpers that step a one-element integer counter array forward and report whether to stop.
Partial Public Class DeepCopy

    Public Shared Function HandleCounter(counter As Integer()) As Integer()
        ' Any other length gives a fresh {0}; otherwise {4} yields a new {5}, leaving the input
        ' array unchanged.
        If (counter.Length <> 1) Then
            Dim tmp(0) As Integer
            Return tmp
        End If
        Return New Integer() {counter(0) + 1}
    End Function

    Public Shared Function ShouldBreak(counter As Integer()) As Boolean
        ShouldBreak = False
    End Function


End Class

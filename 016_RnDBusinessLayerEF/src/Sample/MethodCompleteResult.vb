' Carries a completion flag together with an aggregate exception.
Namespace Sample
    Friend Class MethodCompleteResult
        Public Property MethodIsCompleted As Boolean
        Public Property ErrorException As System.AggregateException
    End Class
End Namespace

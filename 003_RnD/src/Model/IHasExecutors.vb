' Holds optional decimal ids for an actual executor and a planned executor, with a read-only user
' name for each.
Namespace Model
    Namespace BaseTypes
        Public Interface IHasExecutors
            Property Executor As Nullable(Of Decimal)
            Property PlannedExecutor As Nullable(Of Decimal)
            ReadOnly Property ExecutorUserName As String
            ReadOnly Property PlannedExecutorUserName As String
        End Interface
    End Namespace
End Namespace

Namespace Common
    ''' <summary>
    ''' Dynamic query provider for Entity Framework
    ''' </summary>
    Public Interface IDbQueryProvider
        ''' <summary>
        ''' Both methods return an untyped Object, so callers must cast the result.
        ''' </summary>
        Function Execute(aQuery As String) As Object
        Function ExecuteOrDefault(aQuery As String) As Object
    End Interface
End Namespace

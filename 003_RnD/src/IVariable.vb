''' <summary>
''' Named, settable value with an associated method cell as its context.
''' </summary>
Public Interface IVariable
    Property Name() As String
    Property Value() As Object
    Property Context() As Model.IMethodCell
End Interface

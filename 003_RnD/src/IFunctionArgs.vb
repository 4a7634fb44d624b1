''' <summary>
''' Interface for holding function arguments
''' </summary>
Public Interface IFunctionArgs
    Property BaseObject() As Object
    ''' <summary>
    ''' HasResult lets a handler report that it supplied a result even when Result is Nothing.
    ''' </summary>
    Property HasResult() As Boolean
    Property Result() As Object
    ''' <summary>
    ''' Each argument is an IExpression with its own Evaluate, not an already computed value.
    ''' </summary>
    Property Parameters() As IExpression()
End Interface

Public Interface IParameterArgs
    Property Result() As Object
    Property HasResult() As Boolean
End Interface

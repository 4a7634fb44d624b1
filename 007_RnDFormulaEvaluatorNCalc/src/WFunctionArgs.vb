''' <summary>
''' Carries a function call's flag, wrapped argument expressions and result to the host. BaseObject
''' holds the underlying NCalc args, which built-in functions write their results through.
''' </summary>
Public Class WFunctionArgs
    Implements IFunctionArgs
    Public Property HasResult As Boolean Implements IFunctionArgs.HasResult
    Public Property Parameters As IExpression() Implements IFunctionArgs.Parameters
    Public Property Result As Object Implements IFunctionArgs.Result

    ''' <summary>
    ''' Possibility to keep some extra info
    ''' </summary>
    Private mBaseObject As Object = Nothing

    Public Property BaseObject As Object Implements IFunctionArgs.BaseObject
        Get
            Return mBaseObject
        End Get
        Set(value As Object)
            mBaseObject = value
        End Set
    End Property

End Class

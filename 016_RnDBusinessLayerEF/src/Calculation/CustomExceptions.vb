Namespace Calculation

    ''' <summary>
    ''' Derives directly from Exception, so a handler for InvalidVariableException does not catch
    ''' it.
    ''' </summary>
    Public Class InvalidCellIdentifierException : Inherits Exception
        Public Sub New(Optional aMessage As String = "Invalid cell identifier")
            MyBase.New(aMessage)
        End Sub
    End Class

    ''' <summary>
    ''' Also outside the InvalidVariableException hierarchy.
    ''' </summary>
    Public Class DuplicateCellEvaluatorException : Inherits Exception
        Public Sub New(Optional aMessage As String = "An Evaluator already exists for the cell")
            MyBase.New(aMessage)
        End Sub
    End Class

    ''' <summary>
    ''' Keys of the BusinessExceptions resource for the errors of custom function calls.
    ''' </summary>
    Public Enum CustomExceptionTranslationKey
        NoCustomFunction
        CustomFunctionInvocationFailed
    End Enum

End Namespace

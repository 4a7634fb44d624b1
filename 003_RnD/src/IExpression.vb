''' <summary>
''' Expression evaluation interface
''' </summary>
Public Interface IExpression
    ''' <summary>
    ''' Handlers answer a named function call by setting Result and HasResult on aArgs.
    ''' </summary>
    Event EvaluateFunction(aName As String, aArgs As IFunctionArgs, aValueSetHandler As Calculation.IValueSetHandler, aCalculatedCell As Model.IMethodCell)
    ''' <summary>
    ''' Named parameters follow the same pattern through IParameterArgs.
    ''' </summary>
    Event EvaluateParameter(aName As String, aArgs As IParameterArgs)
    Function Evaluate() As Object
    Property Parameters As Dictionary(Of String, Object)
    Property ValueSetHandler As Calculation.IValueSetHandler
    Property ExpressionContext As Model.IMethodCell
    Property Options() As INCalcOptions
End Interface

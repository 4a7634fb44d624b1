' Turns a parsed variable into a value, or into the evaluator for its base object.
Namespace Calculation
Public Interface IVariableResolver
    Function ResolveVariableExpression(varParseTree As CalculationParser.VariableContext) As IValueType
    Function GetBaseObject(ByVal varParseTree As CalculationParser.VariableContext) As IVariableEvaluator
End Interface
End Namespace

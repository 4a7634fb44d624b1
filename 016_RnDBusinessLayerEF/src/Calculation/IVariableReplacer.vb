' Pre-processes a formula string and returns the original parsed VariableContext for a variable
' name.
Imports RnD.BusinessLayer.EF.Calculation

Namespace Calculation
Public Interface IVariableReplacer
    Function PreProcessFormula(ByVal aFormula As String) As String
    Function GetOriginalVariableParseTree(ByVal aVarName As String) As CalculationParser.VariableContext
End Interface
End Namespace

' Factory that returns a new Calculation.SheetEvaluator built on the given sheet each time it is
' called.
Imports RnD.Calculation

Public Class ConcreteFormulaEvaluatorFactory
    Implements IFormulaEvaluatorFactory
    Public Function GetSheetEvaluator(aSheet As ISheet) As ISheetEvaluator Implements IFormulaEvaluatorFactory.GetSheetEvaluator
        Return New Calculation.SheetEvaluator(aSheet)
    End Function
End Class

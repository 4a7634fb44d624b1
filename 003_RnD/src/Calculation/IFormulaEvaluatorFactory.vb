' Returns a sheet evaluator for the given sheet.
Namespace Calculation
  Public Interface IFormulaEvaluatorFactory
    Function GetSheetEvaluator(ByVal aSheet As ISheet) As ISheetEvaluator

  End Interface

End Namespace

Namespace Calculation
  ''' <summary>
  ''' Evaluate returns nothing, so any result can only come from side effects on the cells passed
  ''' in.
  ''' </summary>
  Public Interface ISheetEvaluator
    ''' <summary>
    ''' Evaluates the calculated cells (with started evaluation) when the cells are marked by the core as calculated or calculation subcells.
    ''' </summary>
    ''' <param name="aCalculatedCells">Represents the list of calculated cells that must be evaluated.</param>
    ''' <remarks></remarks>
    Sub Evaluate(ByVal aCalculatedCells As IEnumerable(Of Tuple(Of ICellBase, String)))
    Sub AddOrSetCalculationFormula(ByVal aCell As ICellBase, ByVal aCalculationFormula As String)
    Sub EvaluateFunctions()

  End Interface

End Namespace

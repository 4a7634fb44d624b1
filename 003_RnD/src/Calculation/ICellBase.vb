' Exposes the read-only string Id by which calculations refer to a cell.
Namespace Calculation
  Public Interface ICellBase
    ReadOnly Property Id As String
  End Interface

End Namespace

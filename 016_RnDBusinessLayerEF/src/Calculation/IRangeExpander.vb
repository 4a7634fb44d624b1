' Takes a formula string and returns a rewritten formula string.
Namespace Calculation
Public Interface IRangeExpander
    Function ExpandRange(formula As String) As String
End Interface
End Namespace

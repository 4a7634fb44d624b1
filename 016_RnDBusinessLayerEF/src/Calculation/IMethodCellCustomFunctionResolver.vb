' Runs a custom function by id, given evaluated arguments, their cell ids, the calling cell and a
' value-set handler.
Imports RnD.Calculation

Namespace Calculation
Public Interface IMethodCellCustomFunctionResolver
    Function Execute(aFunctionId As String, aArguments As List(Of IValueType), aArgumentCellIds As List(Of String), aCalculationCell As ICellBase, aValueSSetHandler As IValueSetHandler) As IValueType
End Interface
End Namespace

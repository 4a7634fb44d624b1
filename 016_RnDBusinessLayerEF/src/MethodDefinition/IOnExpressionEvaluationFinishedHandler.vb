' Callback invoked after an expression evaluates: it gets the calculated cell and its nullable
' numeric, string and raw values, and returns a FormattedValueDTO.
Imports RnD.BusinessLayer.EF.Interfaces

Namespace MethodDefinition
Public Interface IOnExpressionEvaluationFinishedHandler
    Function OnExpressionEvaluationFinished(aCalculationResult As RnD.BusinessLayer.EF.Calculation.ICalculatedCell,
                                            ByVal aNumericValue As Decimal?, ByVal aStringValue As String, ByVal aRawValue As Decimal?) As RnD.Common.Model.FormattedValueDTO
End Interface
End Namespace

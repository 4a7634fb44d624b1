' Joins the calculated-cell, string and raw value contracts so that one call stores the result,
' string and raw values together.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Calculation
Public Interface ICalculatedMethodCell
    Inherits ICalculatedCell, IHasNumericRawAndStringValue, IHasRawValue

    Sub SetResultWithStringAndRaw(aResult As IValueType, aStringValueSet As IValueType, aRawValueSet As IValueType)

End Interface


End Namespace

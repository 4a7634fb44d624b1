' Contract for writing a computed IValueType result into a named property.
Imports RnD.BusinessLayer.EF.Calculation

Namespace Calculation
Public Interface IBomGridRowEvaluator
    Sub SetPropertyValue(ByVal aProperty As String, ByVal aResult As IValueType)
End Interface
End Namespace

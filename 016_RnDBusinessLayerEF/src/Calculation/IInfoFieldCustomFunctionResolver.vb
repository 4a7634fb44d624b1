' Evaluates a named info-field custom function from an argument list and a BaseDTO, returning an
' IValueType.
Imports RnD.Common.Interfaces

Namespace Calculation
Public Interface IInfoFieldCustomFunctionResolver
    Function EvaluateCustomFunction(ByVal aFunctionName As String, ByVal toList As List(Of Object), ByVal baseDTO As RnD.Common.Interfaces.BaseDTO) As IValueType
End Interface
End Namespace

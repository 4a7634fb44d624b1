' Evaluates a named workbench custom function over untyped arguments and a BaseDTO, returning one
' IValueType.
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.MethodDefinition

Namespace Calculation
Public Interface IFormulaWorkbenchCustomFunctionResolver
    Function EvaluateCustomFunction(ByVal aFunctionName As String, ByVal toList As List(Of Object), ByVal baseDTO As RnD.Common.Interfaces.BaseDTO) As IValueType
End Interface
End Namespace

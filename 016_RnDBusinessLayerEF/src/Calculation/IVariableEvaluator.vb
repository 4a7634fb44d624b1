' Chains lookups along a variable path: each property or index step returns a new evaluator, until
' GetValue yields the IValueType; the store gives the first evaluator by id.
Imports RnD.BusinessLayer.EF.Calculation

Namespace Calculation
Public Interface IVariableEvaluator
    Function GetProperty(ByVal aProperty As String) As IVariableEvaluator
    Function AtIndex(ByVal aIndex As Integer) As IVariableEvaluator
    Function GetStringProperty(ByVal aProperty As String) As IVariableEvaluator
    Function GetValue() As IValueType
End Interface

Public Interface IVariableEvaluatorStore
    Function GetEvaluatorFor(ByVal aId As String) As IVariableEvaluator
End Interface
End Namespace

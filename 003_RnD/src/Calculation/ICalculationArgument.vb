' Carries a calculation argument's Value, ValueS, ValueR and its method cell Context.
Namespace Calculation
  Public Interface ICalculationArgument
    Property Value As Double
    Property Context As RnD.Model.IMethodCell
    Property ValueS As String
    Property ValueR As Double
  End Interface

End Namespace

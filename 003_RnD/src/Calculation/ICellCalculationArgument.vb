' Pairs a cell argument's IValueType value with the string id of its context.
Namespace Calculation
  Public Interface ICellCalculationArgument
    Property Value As IValueType
    Property ContextId As String
  End Interface

End Namespace

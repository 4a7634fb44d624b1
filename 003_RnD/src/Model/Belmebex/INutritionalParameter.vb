' One nutritional value in both numeric and string form, plus its format and unit.
Namespace Model.Belmebex

  Public Interface INutritionalParameter
    Property ParameterDefinition As Decimal?
    Property ShortDescription As String
    Property Format As String
    Property Value As Double?
    Property StringValue As String
    Property Unit As String
  End Interface

End Namespace

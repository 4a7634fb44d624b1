' Custom population of result validation data, given a sample id and an attribute value string.
Namespace CustomFunctionTypes

  Public Interface ICustomResultValidationDataPopulation
    Inherits RnD.Common.CustomFunctions.IBaseCustomFunction

    Function Execute(ByVal aSampleId As Decimal, ByVal aAttributeValue As String) As ResultValidationDataPopulationResults
  End Interface

End Namespace

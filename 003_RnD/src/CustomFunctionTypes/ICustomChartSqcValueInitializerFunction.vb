' Custom initializer for the SQC values of the chart with the given id.
Namespace CustomFunctionTypes
  Public Interface ICustomChartSqcValueInitializerFunction
    Inherits Common.CustomFunctions.IBaseCustomFunction

    Sub InitializeSqcValuesForChart(aChartId As Decimal)

  End Interface
End Namespace

' Returns a visualization string for the chart with the given id.
Namespace CustomFunctionTypes
  Public Interface ICustomChartVisualizationFunction
    Inherits Common.CustomFunctions.IBaseCustomFunction

    Function Execute(aChartId As Decimal) As String

  End Interface
End Namespace

' Custom check that returns a Boolean for one chart data point, identified by chart id and two
' sequence numbers.
Namespace CustomFunctionTypes
  Public Interface ICustomChartDatapointValidationFunction
    Inherits Common.CustomFunctions.IBaseCustomFunction

    Function Validate(ByVal aChartId As Decimal, aDataPointSequence As Decimal, aMeasurementSequence As Decimal) As Boolean
  End Interface
End Namespace

' Field holder that ties two sequence numbers to a chart id with an Assign flag.
Namespace CustomFunctionTypes
Public Class ChartAssignmentResults
    Public MeasurementSequence As Decimal
    Public DatapointSequence As Decimal
    Public ChartId As Decimal
    Public Assign As Boolean
End Class
End Namespace

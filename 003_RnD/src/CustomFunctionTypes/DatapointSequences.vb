' Field holder that pairs a datapoint sequence with its measurement sequence.
Namespace CustomFunctionTypes
Public Class DatapointSequences
    Public DatapointSequence As Decimal
    Public MeasurementSequence As Decimal
End Class
End Namespace

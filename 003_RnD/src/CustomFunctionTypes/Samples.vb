' Field holder for a list of sample ids, which stays Nothing until assigned.
Namespace CustomFunctionTypes
Public Class Samples
    Public SampleIds As List(Of Decimal)
End Class
End Namespace

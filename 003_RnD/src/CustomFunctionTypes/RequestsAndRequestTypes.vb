' Groups request ids under each request type id and version; both lists stay Nothing until
' assigned.
Namespace CustomFunctionTypes
Public Class RequestsAndRequestTypes
    Public RequestTypes As List(Of RequestType)

    Public Class RequestType
        Public RequestTypeId As Decimal
        Public RequestTypeVersion As Decimal
        Public RequestIds As List(Of Decimal)
    End Class
End Class
End Namespace

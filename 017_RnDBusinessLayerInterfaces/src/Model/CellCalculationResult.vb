' Holds one cell's calculation result: its id, its name and three value slots.
Namespace Model
    Public Class CellCalculationResult
        Public Property CellId As Decimal
        Public Property Cell As String
        Public Property ValueF As Decimal?
        Public Property ValueS As String
        Public Property ValueR As Decimal?
    End Class
End Namespace

' Holds one price detail row, with a parent link, an optional quantity and price, and a sequence.
Namespace Model

    <Serializable>
    Public Class PriceDetailDTO

        Public Property ParentId As Decimal
        Public Property Quantity As Decimal?
        Public Property Price As Decimal?
        Public Property Sequence As Decimal


    End Class

End Namespace

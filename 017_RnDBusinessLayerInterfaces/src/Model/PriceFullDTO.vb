' Adds no members to PriceHeaderDTO, so it carries the same data as a price header.
Namespace Model

    Public Class PriceFullDTO
        Inherits PriceHeaderDTO

    End Class

End Namespace

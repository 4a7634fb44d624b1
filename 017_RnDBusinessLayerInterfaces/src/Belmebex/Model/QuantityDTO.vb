' Holds an optional amount with its unit, alternative unit and conversion factor.
Namespace Belmebex.Model
Public Class QuantityDTO

    Public Property Value As Decimal?
    Public Property Unit As String
    Public Property AlternativeUnit As String
    Public Property ConversionFactor As Decimal?

End Class
End Namespace

' Holds a currency code, its default marker kept as a string, a rounding setting and a Double
' conversion factor.
Imports System.ComponentModel.DataAnnotations

Namespace Model
    Public Class CurrencyDTO

        <MaxLength(20)>
        Public Property Currency As String
        Public Property IsDefault As String
        <MaxLength(20)>
        Public Property Rounding As String
        Public Property Conversion As Double
    End Class
End Namespace

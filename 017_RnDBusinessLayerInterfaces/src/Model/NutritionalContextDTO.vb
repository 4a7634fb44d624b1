' Locates a nutritional value through an optional spec and info card, a required info field with
' its node number, and a value property name.
Imports RnD.Common.Interfaces

Namespace Model
Public Class NutritionalContextDTO
    Inherits BaseDTO

    Public Property SpecID As Decimal?
    Public Property SpecValue As String
    Public Property SpecVersion As Decimal?
    Public Property InfoCard As Decimal?
    Public Property InfoCardNodeNumber As Decimal?
    Public Property InfoField As Decimal
    Public Property InfoFieldNodeNumber As Decimal
    Public Property ValuePropertyName As String

End Class
End Namespace

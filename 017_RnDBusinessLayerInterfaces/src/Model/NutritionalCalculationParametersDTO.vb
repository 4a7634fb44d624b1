' Parameters for a nutritional calculation: the specification ID and version, an optional
' calculation date, and a PPSGLevel.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
Public Class NutritionalCalculationParametersDTO
    Inherits BaseDTO


    Public Property SpecId As Decimal

    Public Property SpecVersion As Decimal

    Public Property CalculationDate As DateTimeOffset?

    Public Property PPSGLevel As PPSGLevel

End Class
End Namespace

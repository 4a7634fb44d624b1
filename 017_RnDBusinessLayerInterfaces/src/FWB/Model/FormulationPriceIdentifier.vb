' Identifies one price by price type and plant. The Price setter passes it to
' CalculatePriceQuantities.
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json
Imports RnD.Common
Imports RnD.Common.Enums

Namespace FWB.Model
Public Class FormulationPriceIdentifier
    Public Property PriceType As Decimal
    Public Property PlantLO As Decimal
    Public Property IsDynamic As Boolean = False
    Public Property DynamicPlant As Decimal?

End Class
End Namespace

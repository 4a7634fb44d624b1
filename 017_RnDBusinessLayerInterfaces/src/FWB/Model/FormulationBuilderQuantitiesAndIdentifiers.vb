' Base for the column and cell DTOs, holding material and parent unique ids, four nullable
' quantity variants and the five price fields that IHasPriceValuesAndCalculatedValues requires.
' Discount alone is Decimal?, unlike the Double? quantities and prices, and any of them can be
' Nothing.
Imports RnD.Common.Interfaces

Namespace FWB.Model
    Public Class FormulationBuilderQuantitiesAndIdentifiers
        Inherits BaseDTO
        Implements IHasPriceValuesAndCalculatedValues

        Public Property MaterialUniqueId As Decimal
        Public Property ParentUniqueId As Decimal
        Public Property Quantity As Double?
        Public Property RescaledQuantity As Double?
        Public Property RelativeQuantity As Double?
        Public Property RolledupQuantity As Double?
        Public Property Price As Double? Implements IHasPriceValuesAndCalculatedValues.Price
        Public Property Discount As Decimal? Implements IHasPriceValuesAndCalculatedValues.Discount
        Public Property ContributedPrice As Double? Implements IHasPriceValuesAndCalculatedValues.ContributedPrice
        Public Property RolledupPrice As Double? Implements IHasPriceValuesAndCalculatedValues.RolledupPrice
        Public Property ResolvedPrice As Double? Implements IHasPriceValuesAndCalculatedValues.ResolvedPrice
    End Class
End Namespace

''' <summary>
''' Flat record of one material's four calculated quantities, identified by MaterialUniqueID; plain
''' auto properties with none of the calculator behavior of the formulation header.
''' </summary>
Public Class FormulationMaterialCalculationResultDTO
    Implements IHasCalculatedQuantities
    <Validation.Attributes.MaxRangeDecimal(38)>
    Public Property MaterialUniqueID As Decimal
    Public Property Quantity As Double Implements IHasCalculatedQuantities.Quantity
    Public Property RelativeQuantity As Double Implements IHasCalculatedQuantities.RelativeQuantity
    Public Property RolledupQuantity As Double Implements IHasCalculatedQuantities.RolledupQuantity

    Public Property RescaledQuantity As Double Implements IHasCalculatedQuantities.RescaledQuantity
End Class

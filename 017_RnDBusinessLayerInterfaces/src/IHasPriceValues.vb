''' <summary>
''' The price and discount entered for a formulation material.
''' </summary>
Public Interface IHasPriceValues

	Property Discount As Decimal?
	Property Price As Double?

End Interface

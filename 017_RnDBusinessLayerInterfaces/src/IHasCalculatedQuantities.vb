''' <summary>
''' The calculated quantities of a formulation material.
''' </summary>
Public Interface IHasCalculatedQuantities

	Property Quantity As Double
	Property RelativeQuantity As Double
	Property RolledupQuantity As Double
	Property RescaledQuantity As Double

End Interface

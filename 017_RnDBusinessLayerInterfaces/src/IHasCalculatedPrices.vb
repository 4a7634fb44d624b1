''' <summary>
''' The calculated prices of a formulation material.
''' </summary>
Public Interface IHasCalculatedPrices

	Property ContributedPrice As Double?
	Property RolledupPrice As Double?
	Property ResolvedPrice As Double?

End Interface

''' <summary>
''' Identifies a formulation material and its parent material.
''' </summary>
Public Interface IHasQuantitiesIdentifiers

	Property MaterialUniqueID As Decimal
	Property ParentUniqueId As Decimal

End Interface

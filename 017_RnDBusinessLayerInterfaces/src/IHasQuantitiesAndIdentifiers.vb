''' <summary>
''' Calculated quantities together with the material and parent identifiers.
''' </summary>
Public Interface IHasQuantitiesAndIdentifiers
	Inherits IHasCalculatedQuantities, IHasQuantitiesIdentifiers

End Interface

''' <summary>
''' Material identifiers together with the parent object itself.
''' </summary>
Public Interface IHasQuantitiesIdentifiersAndParent(Of TParent)
	Inherits IHasQuantitiesIdentifiers

	Property Parent As TParent

End Interface

''' <summary>
''' A node of the quantity calculation tree: quantities, identifiers, parent and children.
''' </summary>
Public Interface IHasQuantitiesIdentifiersParentAndChildren(Of TParent, TChild)
	Inherits IHasQuantitiesAndIdentifiers, IHasQuantitiesIdentifiersAndParent(Of TParent)

	Property Children As List(Of TChild)

End Interface

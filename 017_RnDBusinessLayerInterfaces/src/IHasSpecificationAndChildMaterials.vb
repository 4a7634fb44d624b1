''' <summary>
''' A material with its specification and its child materials.
''' </summary>
Public Interface IHasSpecificationAndChildMaterials(Of T)
	Inherits IHasSpecificationIdAndVersion

	Property Children As List(Of T)

End Interface

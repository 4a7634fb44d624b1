''' <summary>
''' The specification id and version a material comes from.
''' </summary>
Public Interface IHasSpecificationIdAndVersion

	Property Specification As Decimal
	Property SpecificationVersion As Decimal

End Interface

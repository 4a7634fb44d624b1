''' <summary>
''' Adds a specification status and a status colour, both strings, on top of specification id and
''' version.
''' </summary>
Public Interface IHasSpecificationInfo
	Inherits IHasSpecificationIdAndVersion

	Property SpecificationStatus As String
	Property SpecificationStatusColor As String

End Interface

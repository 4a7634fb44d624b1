''' <summary>
''' Contract for objects carrying contributed, rolled-up and resolved values, each a nullable
''' Double.
''' </summary>
Public Interface IHasCalculatedValues
	Property ContributedValue As Double?
	Property RolledupValue As Double?
	Property ResolvedValue As Double?
End Interface

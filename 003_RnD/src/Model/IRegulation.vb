' Describes a regulation through a nullable ID and read-only short and long descriptions.
Namespace Model
	Public Interface IRegulation
		Inherits IStandardCustomizationObject

		ReadOnly Property ID As Decimal?
		ReadOnly Overloads Property ShortDescription As String
		ReadOnly Overloads Property Description As String

	End Interface
End Namespace

' Carries a format, a formula and named numeric, string and empty variables for one calculation.
Namespace Model
	Public Class BasicCalculationDTO

		Public Format As String
		Public Formula As String
		Public NumericVariables As Dictionary(Of String, Double?)
		Public StringVariables As Dictionary(Of String, String)
		Public EmptyVariables As Dictionary(Of String, String)

	End Class
End Namespace

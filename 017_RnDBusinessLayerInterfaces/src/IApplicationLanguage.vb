''' <summary>
''' Contract for reading and saving a user's preference as one string.
''' </summary>
Public Interface IApplicationLanguage

	Function GetPreference() As String
	Sub AddOrUpdateUserPreferences(aUserPreference As String)

End Interface

''' <summary>
''' Looks up several preferences at once and returns a name-to-value dictionary.
''' </summary>
Public Interface IPreferenceProvider
    Function GetPreferenceValues(ByVal aPreferenceNames As List(Of String)) As Dictionary(Of String, String)
End Interface

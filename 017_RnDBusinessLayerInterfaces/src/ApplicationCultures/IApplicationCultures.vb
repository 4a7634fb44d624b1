' Returns a header string and stores user preferences that arrive as one string.
Imports System.ServiceModel

Namespace ApplicationCultures
Public Interface IApplicationCultures
    
    Function GetHeader() As String

    Sub AddOrUpdateUserPreferences(aUserPreferencesObject As String)

End Interface
End Namespace

' Declares listing data languages and adding or updating a user preference from a DataLanguageDTO.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace DataLanguages
    Public Interface IDataLanguages
        Function GetHeaders() As List(Of DataLanguageDTO)

        Sub AddOrUpdateUserPreferences(aUserPreferencesObject As DataLanguageDTO)
    End Interface
End Namespace

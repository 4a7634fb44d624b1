' Saves one user task preference and copies the preferences of an id from an old version to a new
' one.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IUserTaskPreferences

    Sub SaveUserTaskPreferences(aUserTaskPreference As UserTaskPreferenceDTO)
    Sub DuplicateUserTaskPreferences(aId As Decimal?, aOldVersion As Decimal?, aNewVersion As Decimal?)

End Interface

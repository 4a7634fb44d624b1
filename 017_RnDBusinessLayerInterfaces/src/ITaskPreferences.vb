' Reads a task version's preferences and saves a new list against the old one under a nullable
' parent id and version.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface ITaskPreferences


    Sub Update(newPreferences As List(Of TaskPreferenceDTO), oldPreferences As List(Of TaskPreferenceDTO), aParentID As Decimal?, aParentVersion As Decimal?)

    Function GetPreferencesForTask(aTaskId As Decimal, aTaskVersion As Decimal) As IEnumerable(Of TaskPreferenceDTO)

End Interface

' Looks up preference values by name from a queryable preference source supplied at construction.
' The filter and projection only build a query, which runs when the loop enumerates it. Each name
' then keeps the row with the smallest sequence, and the result maps each name to its value.
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Microsoft.Preferences

Public Class PreferenceProvider
    Implements IPreferenceProvider

    ''' <summary>
    ''' Held as a query rather than a list, so each call enumerates the source again.
    ''' </summary>
    Private mPreferences As IQueryable(Of RndvPref)

    Public Sub New(aPreferences As IQueryable(Of RndvPref))
        mPreferences = aPreferences
    End Sub

    Public Function GetPreferenceValues(aPreferenceNames As List(Of String)) As Dictionary(Of String, String) Implements IPreferenceProvider.GetPreferenceValues

        Dim prefs = mPreferences.
                Where(Function(preference) aPreferenceNames.Contains(preference.PREF_NAME)).
                Select(Function(preference) New TaskPreferenceDTO() With {.Name = preference.PREF_NAME, .Value = preference.PREF_VALUE, .Sequence = preference.SEQ})

        ' there could be preferences with same name but different sequence, so take the first in seq for each name calculated
        Dim orderedPreferenceValuesAsDictionaryBySequence As New Dictionary(Of String, TaskPreferenceDTO)
        For Each taskPref In prefs
            If (orderedPreferenceValuesAsDictionaryBySequence.ContainsKey(taskPref.Name)) Then
                ' The test is strict greater-than, so on equal sequences the row enumerated first
                ' stays. Example: rows A/seq 2 then A/seq 1 leave A with seq 1.
                If orderedPreferenceValuesAsDictionaryBySequence(taskPref.Name).Sequence > taskPref.Sequence Then
                    orderedPreferenceValuesAsDictionaryBySequence.Remove(taskPref.Name)
                    orderedPreferenceValuesAsDictionaryBySequence.Add(taskPref.Name, taskPref)
                End If
            Else
                orderedPreferenceValuesAsDictionaryBySequence.Add(taskPref.Name, taskPref)
            End If
        Next

        ' Requested names with no matching row are absent from the result, not mapped to an empty
        ' value.
        Dim outputDictionay As Dictionary(Of String, String) = orderedPreferenceValuesAsDictionaryBySequence.ToDictionary(Function(x) x.Key, Function(x) x.Value.Value)
        Return outputDictionay
    End Function

    Private Class TaskPreferenceDTO
        Public Name As String
        Public Value As String
        Public Sequence As Decimal
    End Class
End Class

' Reads one user's preference values for a task version and a requested set of names. The user id
' fixed at construction is combined with the task id, version and names as the filter. Rows that
' share a name are reduced in memory to the one with the smallest sequence before the values are
' returned by name.
Imports System.Data.Entity
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Utils
Imports RnD.Model.EF

Public Class UserTaskPreferenceProvider
    Implements IUserTaskPreferenceProvider

    Private mPreferences As IQueryable(Of RndvUsTkPref)
    ''' <summary>
    ''' Every lookup through this instance is limited to this user's rows.
    ''' </summary>
    Private mUserId As Decimal

    ''' <summary>
    ''' Initializes a new instance of the <see cref="UserTaskPreferenceProvider" /> class.
    ''' </summary>
    Public Sub New(ByVal aPreferences As IQueryable(Of RndvUsTkPref), aUserId As Decimal)
        mPreferences = aPreferences
        mUserId = aUserId
    End Sub

    ''' <summary>
    ''' Gets the user task preference values.
    ''' </summary>
    ''' <param name="aPreferenceNames">The preference names.</param>
    ''' <param name="aTaskId">The task identifier.</param>
    ''' <param name="aTaskVersion">The task version.</param>
    ''' <returns>List Of preference values</returns>
    Public Function GetPreferenceValues(ByVal aPreferenceNames As List(Of String), aTaskId As System.Decimal, aTaskVersion As Decimal) As Dictionary(Of String, String) Implements IUserTaskPreferenceProvider.GetPreferenceValues
        ' The query runs when the loop enumerates it; an empty name list or no matching rows
        ' yields an empty dictionary.
        Dim xTaskPreferences = mPreferences.
                         Where(Function(preference) aPreferenceNames.Contains(preference.PREF_NAME) And
                                                    preference.TK = aTaskId And
                                                    preference.TK_VERSION = aTaskVersion And
                                                    preference.US = mUserId).
                        Select(Function(preference) (New TaskPreferenceDTO With {
                                                 .Name = preference.PREF_NAME,
                                                 .Value = preference.PREF_VALUE,
                                                 .Sequence = preference.SEQ
                                                     }))

        Dim xUniqueTaskPreferenceList As New Dictionary(Of String, TaskPreferenceDTO)
        For Each xPref As TaskPreferenceDTO In xTaskPreferences
            If xUniqueTaskPreferenceList.ContainsKey(xPref.Name) Then
                ' Replace only when the stored row's sequence is higher, so with sequences 5, 2, 2
                ' for one name the first row with 2 is kept.
                If xUniqueTaskPreferenceList(xPref.Name).Sequence > xPref.Sequence Then
                    xUniqueTaskPreferenceList.Remove(xPref.Name)
                    xUniqueTaskPreferenceList.Add(xPref.Name, xPref)
                End If
            Else
                xUniqueTaskPreferenceList.Add(xPref.Name, xPref)
            End If
        Next

        ' Drop the sequence and return each name with only its chosen value.
        Return xUniqueTaskPreferenceList.ToDictionary(Function(x) x.Key, Function(x) x.Value.Value)
    End Function

    Private Class TaskPreferenceDTO
        Public Name As String
        Public Value As String
        Public Sequence As Decimal
    End Class
End Class

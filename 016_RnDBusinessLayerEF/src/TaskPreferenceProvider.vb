' Reads a task's preference values for a requested set of names from an injected preference query.
' GetPreferenceValues filters and projects the rows, then collapses repeated names in memory so
' each name maps to the value from its row with the smallest sequence.
Imports System.Data.Entity
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Utils
Imports RnD.Model.EF

Public Class TaskPreferenceProvider
    Implements ITaskPreferenceProvider

    ''' <summary>
    ''' Source of preference rows, supplied by the caller; it is assigned only in the constructor
    ''' and only read afterwards.
    ''' </summary>
    Private mPreferences As IQueryable(Of RndvTkPref)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="TaskPreferenceProvider" /> class.
    ''' </summary>
    Public Sub New(ByVal aPreferences As IQueryable(Of RndvTkPref))
        mPreferences = aPreferences
    End Sub


    ''' <summary>
    ''' Gets the task preference values.
    ''' </summary>
    ''' <param name="aPreferenceNames">The preference names.</param>
    ''' <param name="aTaskId">The task identifier.</param>
    ''' <returns>List of preference values</returns>
    Public Function GetPreferenceValues(ByVal aPreferenceNames As List(Of String), aTaskId As System.Decimal) As Dictionary(Of String, String) Implements ITaskPreferenceProvider.GetPreferenceValues
        ' Filter and projection stay deferred; the rows are fetched when the loop below enumerates
        ' them. A requested name with no matching row is simply absent from the result.
        Dim xTaskPreferences = mPreferences.
                    Where(Function(preference) aPreferenceNames.Contains(preference.PREF_NAME) And
                                               preference.TK = aTaskId).
                    Select(Function(preference) (New TaskPreferenceDTO With {
                                             .Name = preference.PREF_NAME,
                                             .Value = preference.PREF_VALUE,
                                             .Sequence = preference.SEQ
                                                 }))

        Dim xUniqueTaskPreferenceList As New Dictionary(Of String, TaskPreferenceDTO)
        For Each xPref As TaskPreferenceDTO In xTaskPreferences
            If xUniqueTaskPreferenceList.ContainsKey(xPref.Name) Then
                ' Lower sequence wins: rows (A, seq 3, x) then (A, seq 1, y) leave A mapped to y;
                ' on equal sequences the first row read is kept.
                If xUniqueTaskPreferenceList(xPref.Name).Sequence > xPref.Sequence Then
                    xUniqueTaskPreferenceList.Remove(xPref.Name)
                    xUniqueTaskPreferenceList.Add(xPref.Name, xPref)
                End If
            Else
                xUniqueTaskPreferenceList.Add(xPref.Name, xPref)
            End If
        Next

        Return xUniqueTaskPreferenceList.ToDictionary(Function(x) x.Key, Function(x) x.Value.Value)
    End Function

    Private Class TaskPreferenceDTO
        Public Name As String
        Public Value As String
        Public Sequence As Decimal
    End Class
End Class

''' <summary>
''' Does the preference lookup scoped by both task id and task version.
''' </summary>
Public Interface IUserTaskPreferenceProvider
    Function GetPreferenceValues(ByVal aPreferenceNames As List(Of String), ByVal aTaskId As Decimal, ByVal aTaskVersion As Decimal) As Dictionary(Of String, String)
End Interface

''' <summary>
''' Does the same name-to-value preference lookup, scoped by task id.
''' </summary>
Public Interface ITaskPreferenceProvider
    Function GetPreferenceValues(ByVal aPreferenceNames As List(Of String), ByVal aTaskId As Decimal) As Dictionary(Of String, String)
End Interface

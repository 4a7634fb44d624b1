' Maps a property name to a display string.
Namespace Task
Public Interface ITaskKeyPropertyDisplayValueMapper
    Function Map(aPropertyName As String) As String
End Interface
End Namespace

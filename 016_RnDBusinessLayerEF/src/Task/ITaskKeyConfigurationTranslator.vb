' Turns a property name into an object display name.
Namespace Task
Public Interface ITaskKeyConfigurationTranslator
    Function GetObjectDisplayName(aPropertyName As String) As String
End Interface

End Namespace

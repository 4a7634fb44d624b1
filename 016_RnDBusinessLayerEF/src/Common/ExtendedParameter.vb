' Carries one named parameter as three strings: its type, name and value.
Namespace Common
  Public Class ExtendedParameter

    Public Property ParameterType As String
    Public Property ParameterName As String
    Public Property ParameterValue As String

  End Class
End Namespace

' Declares read-only default time zone and format strings, and a list of variable formats limited
' by an optional count.
Namespace SystemConfiguration
    Public Interface ISystemConfiguration
        ReadOnly Property DefaultTimeZone() As String
        ReadOnly Property DefaultFormat() As String
        Function GetAllVariableFormats(ByVal count As Decimal?) As List(Of FormatDTO)

    End Interface
End Namespace

Namespace API.Enums
    ''' <summary>
    ''' The level at which the API logs a call.
    ''' </summary>
    Public Enum LogLevel
        Standard
    End Enum
End Namespace

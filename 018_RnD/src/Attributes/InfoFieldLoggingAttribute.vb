Namespace Model
    ''' <summary>
    ''' Gives the API log level at which reads of the marked info field property are logged. It
    ''' carries no logic.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class InfoFieldLoggingAttribute
        Inherits Attribute

        Public Property ApiLogLevel As API.Enums.LogLevel
    End Class
End Namespace

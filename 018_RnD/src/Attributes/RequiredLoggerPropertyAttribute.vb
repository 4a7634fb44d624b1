Namespace Model
    ''' <summary>
    ''' Marks a wrapper class whose changes are logged with its parent object. It carries no logic.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class RequiredLoggerPropertyAttribute
        Inherits Attribute
    End Class
End Namespace

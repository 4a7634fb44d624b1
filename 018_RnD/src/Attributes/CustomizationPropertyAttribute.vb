Namespace Model
    ''' <summary>
    ''' Marks a wrapper property that is one of the customization object's own values. It carries
    ''' no logic.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class CustomizationPropertyAttribute
        Inherits Attribute
    End Class
End Namespace

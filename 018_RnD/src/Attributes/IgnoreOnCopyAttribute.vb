Namespace Model
    ''' <summary>
    ''' Marks a field whose value is not carried over when the object is copied. It carries no
    ''' logic.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field)>
    Public Class IgnoreOnCopyAttribute
        Inherits Attribute
    End Class
End Namespace

' Declares an empty attribute that holds no data and only marks what it decorates.
Namespace Unilink
    Public Class UnilinkCustomObjectMapperAttribute
        Inherits Attribute

    End Class
End Namespace

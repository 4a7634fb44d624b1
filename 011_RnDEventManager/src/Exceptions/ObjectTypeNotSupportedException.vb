' Exception type that carries only a caller-supplied message and no further data.
Namespace Exceptions
Public Class ObjectTypeNotSupportedException
    Inherits Exception
    Public Sub New(aMessage As String)
        MyBase.New(aMessage)
    End Sub
End Class
End Namespace

' Calculator errors: InvalidCellReference specializes InvalidVariableException and builds its
' message from the rejected reference, so callers can catch either level.
Namespace Calculation
    Public Class InvalidVariableException : Inherits System.Exception
        Public Sub New(aMessage As String)
            MyBase.New(aMessage)
        End Sub
    End Class

    Public Class InvalidCellReference : Inherits InvalidVariableException
        Public Sub New(aReference As String)
            MyBase.New($"Invalid referenced cell or out of range [{aReference}]")
        End Sub
    End Class
End Namespace

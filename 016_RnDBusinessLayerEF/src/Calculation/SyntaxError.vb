' Defines the error entry SheetErrorListener collects and the exception carrying those entries.
Namespace Calculation
    Public Class SyntaxError

        Public Overrides Function ToString() As String
            Return MyBase.ToString()
        End Function
    End Class

    Public Class SyntaxErrorException
        Inherits Exception

        Private errors As IEnumerable(Of SyntaxError)

        Public Sub New(errors As IEnumerable(Of SyntaxError))
            Me.errors = errors
        End Sub

        Public Overrides Function ToString() As String
            ' Join puts "SyntaxError: " only between entries, not before the first.
            Return String.Join("SyntaxError: ", errors)
        End Function
    End Class
End Namespace

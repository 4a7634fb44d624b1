' Hands out names "v0", "v1", "v2" and so on from a counter starting at -1.
Namespace Calculation
    Public Class VarnameGenerator
        Private ind As Integer = -1

        Public Overridable Function GetNext() As String
            ind += 1
            Return "v" & ind
        End Function
    End Class
End Namespace

Imports RnD.Common.SubstitutionSyntax

Namespace SubstitutionFunctions
    Public Class Math
        Implements ISubstitutable

        ''' <summary>
        ''' Used to display Pi constant.
        ''' </summary>
        ''' <example>{Math->Pi}</example>
        Public Function Pi() As String
            ' The Double is converted to String implicitly on return.
            Return System.Math.PI
        End Function

        ''' <summary>
        ''' Multiply two numbers.
        ''' </summary>
        ''' <example>{Math->Multiply(3,4)}</example>
        Public Function Multiply(aNumber1 As Integer, aNumber2 As Integer) As String
            ' Integer product. A result beyond the Integer range throws under checked arithmetic.
            Return aNumber1 * aNumber2
        End Function
    End Class
End Namespace

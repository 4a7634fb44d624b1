' Exception that carries a numeric error code taken from a CalculationErrorType value. The private
' parameterless constructor means every instance must be created with an error type.
Namespace Exceptions
    Public Class CalculationException
        Inherits Exception

        Private mErrorCode As Integer

        Public ReadOnly Property ErrorCode As Integer
            Get
                Return mErrorCode
            End Get
        End Property

        Private Sub New()
        End Sub

        Public Sub New(ByVal aErrorType As CalculationErrorType)
            mErrorCode = aErrorType
        End Sub
    End Class
End Namespace

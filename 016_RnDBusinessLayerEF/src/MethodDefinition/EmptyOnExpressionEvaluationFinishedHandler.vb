Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.Common.Model

Namespace MethodDefinition

    ''' <summary>
    ''' Used to avoid the duplication of code in the Rnd and RndLight project
    ''' </summary>
    Public Class EmptyOnExpressionEvaluationFinishedHandler
        Implements IOnExpressionEvaluationFinishedHandler

        Public Function OnExpressionEvaluationFinished(aCalculationResult As ICalculatedCell, aNumericValue As Decimal?, aStringValue As String, aRawValue As Decimal?) As FormattedValueDTO Implements IOnExpressionEvaluationFinishedHandler.OnExpressionEvaluationFinished

            ' Values are passed through unchanged and always marked valid, since no measurement
            ' ranges are checked.
            Return New FormattedValueDTO() With {.DecimalValue = aNumericValue, .StringValue = aStringValue, .RawValue = aRawValue, .IsValid = True}

        End Function

    End Class

End Namespace

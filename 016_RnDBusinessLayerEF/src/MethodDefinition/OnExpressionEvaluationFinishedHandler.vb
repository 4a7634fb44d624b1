Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.Common.Model
Imports RnD.Model.EF

Namespace MethodDefinition

    ''' <summary>
    ''' Handles the end of an expression evaluation on a method sheet.
    ''' The methods in this handler contain code that are needed for Rnd Application, but not for RnD Light application
    ''' </summary>
    Public Class OnExpressionEvaluationFinishedHandler
        Implements IOnExpressionEvaluationFinishedHandler

        Private mMethod As RndvScMe
        Private mMethodSheetEvaluator As IMethodSheetEvaluator

        Public Sub New(aMethod As RndvScMe, ByVal aMethodSheetEvaluator As IMethodSheetEvaluator)
            mMethod = aMethod
            mMethodSheetEvaluator = aMethodSheetEvaluator
        End Sub

        Friend Function OnExpressionEvaluationFinished(aCalculationResult As ICalculatedCell, aNumericValue As Decimal?, aStringValue As String, aRawValue As Decimal?) As FormattedValueDTO Implements IOnExpressionEvaluationFinishedHandler.OnExpressionEvaluationFinished

            ' First throws if no cell definition has a short description equal to the result Id.
            ' With duplicate ids, the first match is used.
            Dim lCellDefinition As RndvScMeCell = mMethod.RndvScMeCell.First(Function(x) x.CELL_SHORT_DESC = aCalculationResult.Id)

            ' MT_VERSION.Value throws if the method has no version set.
            Dim lMatrixCellDef As RndvMtCell = mMethodSheetEvaluator.GetMethodCellDefintion(mMethod.ME, mMethod.MT_VERSION.Value, lCellDefinition.CELL)

            ' Validity and formatting of the result are decided here against the cell's
            ' measurement ranges.
            Return mMethodSheetEvaluator.EvaluateMeasurementRanges(lCellDefinition, lMatrixCellDef, mMethod, aNumericValue, aStringValue, aRawValue)

        End Function

    End Class

End Namespace

' Adds info-card behaviour to the resolver-based base sheet. Custom function calls go to the
' custom function resolver together with the calling cell's DTO. Each formula has its ranges
' expanded before the variable replacer preprocesses it.
Imports RnD.Calculation

Namespace Calculation
    Public Class InfoCardSheet
        Inherits SheetBaseWithResolver

        Private RangeExpander As IRangeExpander
        Private CustomFunctionResolver As IInfoFieldCustomFunctionResolver

        Public Sub New(aCalculationCells As Dictionary(Of String, ICalculatedCell), aVariableReplacer As IVariableReplacer, aVariableResolver As IVariableResolver,
                       aRangeExpander As IRangeExpander, aCustomFunctionResolver As IInfoFieldCustomFunctionResolver)
            MyBase.New(aCalculationCells, aVariableReplacer, aVariableResolver)
            CustomFunctionResolver = aCustomFunctionResolver
            Me.RangeExpander = aRangeExpander
        End Sub


        Public Overrides Function EvaluateFunction(aFunctionName As String, aArguments As List(Of RnD.Calculation.ICellCalculationArgument), aValueSetHandler As RnD.Calculation.IValueSetHandler, aCalculatedCell As RnD.Calculation.ICellBase) As IValueType

            Dim lCalcSheetCell As ICalculatedCell = GetCalculatedCell(aCalculatedCell)
            ' Arguments are reduced to their raw values. The calling cell must implement IHasDTO,
            ' because DirectCast throws otherwise.
            Return CustomFunctionResolver.EvaluateCustomFunction(aFunctionName, aArguments.Select(Function(x) CObj(x.Value.GetValue())).ToList(), DirectCast(lCalcSheetCell, IHasDTO).GetCellDTO)
        End Function

        Protected Overrides Function GetProcessedFormula(x As ICalculatedCell) As String

            Try
                ' Range expansion runs first, so preprocessing sees the expanded argument lists. A
                ' syntax error is logged and yields Nothing rather than propagating.
                Return VariableReplacer.PreProcessFormula(RangeExpander.ExpandRange(x.Formula))
            Catch ex As SyntaxErrorException
                Log.Warn(ex.ToString())
                Return Nothing
            End Try
        End Function

    End Class
End Namespace

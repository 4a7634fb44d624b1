' Evaluates cells looked up by Id. Variables are resolved by the base sheet's resolver, and custom
' function calls are passed to an injected resolver.
Imports PostSharp.Aspects
Imports RnD.Calculation

Namespace Calculation
Partial Public Class FormulaWorkbenchSheet
    Inherits SheetBaseWithResolver

    ''' <summary>
    ''' Receives every custom function call made by this sheet.
    ''' </summary>
    Private ReadOnly mCustomFunctionResolver As IFormulaWorkbenchCustomFunctionResolver

    ''' <summary>
    ''' The sheet finds its cells by Id, so two cells with one Id make ToDictionary throw.
    ''' </summary>
    Public Sub New(aCalculatedCells As IEnumerable(Of ICalculatedCell), aVariableReplacer As IVariableReplacer, aVariableResolver As IVariableResolver, aCustomFunctionResolver As IFormulaWorkbenchCustomFunctionResolver)
        MyBase.New(aCalculatedCells.ToDictionary(Function(x) x.Id), aVariableReplacer, aVariableResolver)
        mCustomFunctionResolver = aCustomFunctionResolver
    End Sub

    Public Overrides Function EvaluateFunction(aFunctionName As String, aArguments As List(Of ICellCalculationArgument), aValueSetHandler As IValueSetHandler, aCalculatedCell As ICellBase) As IValueType
        Dim lCalculatedCell As ICalculatedCell = GetCalculatedCell(aCalculatedCell)
        ' Arguments are reduced to their plain values. The resolver also gets the DTO of the cell
        ' that makes the call.
        Return mCustomFunctionResolver.EvaluateCustomFunction(aFunctionName, aArguments.Select(Function(x) x.Value.GetValue()).ToList(), lCalculatedCell.GetCellDTO())
    End Function

End Class
End Namespace

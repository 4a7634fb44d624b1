' Base for a sheet that a formula engine calculates against. Cells are held in a dictionary keyed
' by Id, and formulas are handed out after variable preprocessing. Results and failures flow back
' into each cell, while the sheet keeps its own lists of cells that succeeded and cells that
' failed. Variables are found through the replacer's parse tree and resolved by a subclass.
' SheetBaseWithResolver resolves them through an IVariableResolver.
Imports CalculationParser
Imports RnD.Calculation
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.BusinessLayer.EF.Constants

Namespace Calculation

  Public MustInherit Class SheetBase
    Implements ISheet

    Protected Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(SheetBase))

    Protected FailedCells As New List(Of ICalculatedCell)
    Protected CalculationCells As Dictionary(Of String, ICalculatedCell)
    Protected SuccessFullCells As New List(Of ICalculatedCell)

    Protected VariableReplacer As IVariableReplacer

    Public Sub New(aCalculationCells As Dictionary(Of String, ICalculatedCell), aVariableReplacer As IVariableReplacer)
      CalculationCells = aCalculationCells
      VariableReplacer = aVariableReplacer
    End Sub

    Public Overridable Sub AddResult(aCell As ICellBase, aResult As IValueType, aStringValueSet As IValueType, aRawValueSet As IValueType) Implements ISheet.AddResult
      Dim calculatedCell = GetCalculatedCell(aCell)
      calculatedCell.SetResult(aResult)
      ' A result the cell rejects makes the cell fail itself, but the sheet's lists stay as they
      ' were. Only a resolved cell moves from the failed list to the success list.
      If calculatedCell.Resolved Then
        If Not SuccessFullCells.Contains(calculatedCell) Then
          SuccessFullCells.Add(calculatedCell)
        End If
        FailedCells.Remove(calculatedCell)
      End If
    End Sub

    Protected Function GetCalculatedCell(aCell As ICellBase) As ICalculatedCell
      Dim ResultItems As ICalculatedCell = Nothing
      ' An Id missing from the dictionary raises a plain Exception, which also aborts
      ' ShouldRecalculate and ExpressionFailed.
      If CalculationCells.TryGetValue(aCell.Id, ResultItems) Then
        Return ResultItems
      Else
        Throw New Exception()
      End If
    End Function


    Public Function ShouldRecalculate(aFailingCells As List(Of ICellBase)) As Boolean Implements ISheet.ShouldRecalculate
      If aFailingCells IsNot Nothing Then
        ' A null list means no rerun. Otherwise a rerun is needed as soon as any failing cell is
        ' between its first and second failure.
        Return aFailingCells.Any(Function(aCell) GetCalculatedCell(aCell).RecalculationNeeded)
      Else
        Return False
      End If
    End Function

    Public Sub ExpressionFailed(aCell As ICellBase) Implements ISheet.ExpressionFailed
      Dim calculatedCell = GetCalculatedCell(aCell)

      calculatedCell.CalculationFailed()
      ' The cell is added once but stays in the success list if it was there.
      If Not FailedCells.Contains(calculatedCell) Then
        FailedCells.Add(calculatedCell)
      End If
    End Sub

    Public Function GetCalculatedCells() As IEnumerable(Of Tuple(Of ICellBase, String)) Implements ISheet.GetCalculatedCells
      ' The query is lazy, so preprocessing and ExpressionFailed run during enumeration. Each
      ' enumeration runs them again, so enumerating twice counts as two failures for a cell.
      Return CalculationCells.Select(Function(x)
                                       Dim cell As ICalculatedCell = x.Value
                                       Dim processedFormula As String = GetProcessedFormula(cell)

                                       ' Nothing from a syntax error also lands here. The cell
                                       ' fails and the Where below drops the entry.
                                       If String.IsNullOrWhiteSpace(processedFormula) Or String.IsNullOrEmpty(processedFormula) Then
                                         ExpressionFailed(cell)
                                         Return Nothing
                                       Else
                                         Return New Tuple(Of ICellBase, String)(cell, processedFormula)
                                       End If
                                     End Function).Where(Function(x) x IsNot Nothing)
    End Function

    Protected Overridable Function GetProcessedFormula(ByVal x As ICalculatedCell) As String
      Try
        Return VariableReplacer.PreProcessFormula(x.Formula)
      Catch ex As SyntaxErrorException
        Log.Warn(ex.ToString())
        Return Nothing
      End Try
    End Function

    Public Function GetVariable(aVariableName As String) As CellVariable Implements ISheet.GetVariable
      Dim variableParseTree As VariableContext = VariableReplacer.GetOriginalVariableParseTree(aVariableName)
      Dim resolvedValue As IValueType
      ' A name with no parse tree gives EmptyValue, still wrapped with the requested name.
      If variableParseTree IsNot Nothing Then
        resolvedValue = ResolveVariable(variableParseTree)
      Else
        resolvedValue = EmptyValue.Instance
      End If

      Return New CellVariable(aVariableName, resolvedValue)
    End Function

    Protected MustOverride Function ResolveVariable(varParseTree As VariableContext) As IValueType

    Public MustOverride Function EvaluateFunction(aFunctionName As String, aArguments As List(Of ICellCalculationArgument), aValueSetHandler As RnD.Calculation.IValueSetHandler, aCalculatedCell As ICellBase) As IValueType Implements ISheet.EvaluateFunction

    Public Function GetFailedCells() As List(Of ICalculatedCell)
      ' ToList returns a new list, so changing it leaves the sheet's list as it is, though the
      ' cells are shared.
      Return FailedCells.ToList()
    End Function

    Public Function GetSuccessFullCells() As List(Of ICalculatedCell)
      Return SuccessFullCells.ToList()
    End Function

  End Class

  Public MustInherit Class SheetBaseWithResolver
    Inherits SheetBase

    Protected VariableResolver As IVariableResolver

    Public Sub New(aCalculationCells As Dictionary(Of String, ICalculatedCell), aVariableReplacer As IVariableReplacer, aVariableResolver As IVariableResolver)
      MyBase.New(aCalculationCells, aVariableReplacer)
      VariableResolver = aVariableResolver
    End Sub


    Protected Overrides Function ResolveVariable(varParseTree As VariableContext) As IValueType
      Try
        ' Syntax and invalid-variable errors are logged and give EmptyValue, the same as an
        ' unknown variable.
        Return VariableResolver.ResolveVariableExpression(varParseTree)
      Catch ex As SyntaxErrorException
        Log.Warn(ex.ToString())
      Catch ex As InvalidVariableException
        Log.Warn($"Cant access variable [{varParseTree.GetText()}]. {ex.Message}")
      End Try

      Return EmptyValue.Instance
    End Function

  End Class
End Namespace

Imports RnD
Imports RnD.Calculation
Imports RnD.FormulaEvaluator.NCalc
Imports Xunit

Public Class Part007Tests

    ''' <summary>
    ''' The smallest possible ICellBase: just an Id, which TestSheet uses as the key for results and
    ''' failures.
    ''' </summary>
    Private Class Cell
        Implements ICellBase
        Public Sub New(aId As String)
            Id = aId
        End Sub
        Public ReadOnly Property Id As String Implements ICellBase.Id
    End Class

    ''' <summary>
    ''' Holds the variables and the cells' results by name; its one function, myfn, adds its arguments.
    ''' </summary>
    Private Class TestSheet
        Implements ISheet
        ''' <summary>
        ''' Holds input values and computed results by cell id. GetVariable reads from it, so a
        ''' formula can use an earlier cell's result.
        ''' </summary>
        Public ReadOnly Values As New Dictionary(Of String, IValueType)
        ''' <summary>
        ''' Ids reported through ExpressionFailed, in the order they were reported.
        ''' </summary>
        Public ReadOnly Failed As New List(Of String)
        ''' <summary>
        ''' Records every EvaluateFunction call, including calls to names that return EmptyValue.
        ''' </summary>
        Public ReadOnly Calls As New List(Of Tuple(Of String, List(Of ICellCalculationArgument), IValueSetHandler))

        Public Function GetVariable(aName As String) As CellVariable Implements ISheet.GetVariable
            Dim lValue As IValueType = Nothing
            ' A name not in Values yields UnresolvedValue.Instance instead of an exception. The
            ' later-pass and never-resolves tests depend on this.
            Return New CellVariable(aName, If(Values.TryGetValue(aName, lValue), lValue, UnresolvedValue.Instance))
        End Function
        Public Function GetCalculatedCells() As IEnumerable(Of Tuple(Of ICellBase, String)) Implements ISheet.GetCalculatedCells
            Return Nothing
        End Function
        Public Sub AddResult(aCell As ICellBase, aResult As IValueType, aStringValueSet As IValueType, aRawValueSet As IValueType) Implements ISheet.AddResult
            ' Only the result is kept; the string and raw value sets are ignored. A repeated
            ' result for the same cell overwrites the earlier one.
            Values(aCell.Id) = aResult
        End Sub
        Public Sub ExpressionFailed(aCell As ICellBase) Implements ISheet.ExpressionFailed
            Failed.Add(aCell.Id)
        End Sub
        Public Function ShouldRecalculate(aFailingCells As List(Of ICellBase)) As Boolean Implements ISheet.ShouldRecalculate
            Return False
        End Function
        Public Function EvaluateFunction(aFunctionName As String, aArguments As List(Of ICellCalculationArgument), aValueSetHandler As IValueSetHandler, aCalculatedCell As ICellBase) As IValueType Implements ISheet.EvaluateFunction
            Calls.Add(Tuple.Create(aFunctionName, aArguments, aValueSetHandler))
            ' Any other function name gives EmptyValue. With "unknown(1) * 2" this makes cell B
            ' fail.
            If aFunctionName <> "myfn" Then Return EmptyValue.Instance
            ' The arguments are summed as Double. For example, myfn(V, 2) with V = 5 gives 7.
            Return New NumericValue(aArguments.Sum(Function(a) CDbl(a.Value.GetValue())))
        End Function
    End Class

    ''' <summary>Evaluates cells written as "Id=formula" and returns the sheet.</summary>
    Private Shared Function Evaluate(aSheet As TestSheet, ParamArray aCells As String()) As TestSheet
        ' Each cell is split at the first "=" only, so the formula part may contain "=" itself.
        Dim lCells = aCells.Select(Function(c) c.Split({"="c}, 2)).Select(Function(p) Tuple.Create(Of ICellBase, String)(New Cell(p(0)), p(1)))
        ' Cells are handed over in the order given. The evaluator writes results back through this
        ' sheet's AddResult.
        Call New ConcreteFormulaEvaluatorFactory().GetSheetEvaluator(aSheet).Evaluate(lCells.ToList())
        Return aSheet
    End Function

    Private Shared Function Result(aSheet As TestSheet, aId As String) As Object
        ' Throws KeyNotFoundException if the cell never received a result.
        Return aSheet.Values(aId).GetValue()
    End Function

    <Fact>
    Public Sub ArithmeticFollowsPrecedence()
        ' 1 + 2 * 3 = 7, (1 + 2) * 3 = 9, and 10 / 4 = 2.5, so "/" is not integer division.
        Dim lSheet = Evaluate(New TestSheet(), "A=1 + 2 * 3", "B=(1 + 2) * 3", "C=10 / 4")
        Assert.Equal(7.0, Result(lSheet, "A"))
        Assert.Equal(9.0, Result(lSheet, "B"))
        Assert.Equal(2.5, Result(lSheet, "C"))
    End Sub

    <Fact>
    Public Sub BuiltInsTakeDegreesAndLogIsBaseTen()
        ' sin(30) = 0.5 and cos(60) + 1 = 1.5 hold only in degrees. log(100) = 2 is base ten, and
        ' ln(E) = 1 means E is e. round(1.25, 1) must give 1.3, not the 1.2 of round-half-to-even.
        ' x2(3) must give 6.
        Dim lSheet = Evaluate(New TestSheet(), "S=sin(30)", "C=cos(60) + 1", "L=log(100)", "N=ln(E)", "R=round(1.25, 1)", "X=x2(3)")
        Assert.Equal(0.5, CDbl(Result(lSheet, "S")), 10)
        Assert.Equal(1.5, CDbl(Result(lSheet, "C")), 10)
        Assert.Equal(2.0, CDbl(Result(lSheet, "L")), 10)
        Assert.Equal(1.0, CDbl(Result(lSheet, "N")), 10)
        Assert.Equal(1.3, Result(lSheet, "R"))
        Assert.Equal(6.0, Result(lSheet, "X"))
    End Sub

    <Fact>
    Public Sub UnknownFunctionGoesToTheSheetWithItsArguments()
        Dim lSheet = New TestSheet()
        lSheet.Values("V") = New NumericValue(5)
        ' A is 5 + 2 = 7. B is 1 + 3 = 4.
        Evaluate(lSheet, "A=myfn(V, 2)", "B=1 + myfn(3)")
        Assert.Equal(7.0, Result(lSheet, "A"))
        Assert.Equal(4.0, Result(lSheet, "B"))

        Dim lOuter = lSheet.Calls(0)
        Assert.Equal("myfn", lOuter.Item1)
        ' An argument that names a variable keeps that name as its ContextId. A literal has no
        ' ContextId, only its value.
        Assert.Equal("V", lOuter.Item2(0).ContextId)
        Assert.Null(lOuter.Item2(1).ContextId)
        Assert.Equal(2.0, lOuter.Item2(1).Value.GetValue())
        ' Only a call that is the whole formula gets the cell's real value set handler.
        Assert.False(lOuter.Item3.IsDummy)
        Assert.True(lSheet.Calls(1).Item3.IsDummy)
    End Sub

    <Fact>
    Public Sub CellsResolveOnALaterPass()
        ' The cells are listed against their dependency order: C needs B, and B needs A. C still
        ' reaches (2 + 1) * 2 = 6 and nothing fails.
        Dim lSheet = Evaluate(New TestSheet(), "C=[B] * 2", "B=[A] + 1", "A=2")
        Assert.Equal(6.0, Result(lSheet, "C"))
        Assert.Empty(lSheet.Failed)
    End Sub

    <Fact>
    Public Sub CellThatNeverResolvesIsReportedFailed()
        ' Missing is never in Values, and unknown returns EmptyValue, so A and B are reported in
        ' cell order. C is evaluated regardless.
        Dim lSheet = Evaluate(New TestSheet(), "A=[Missing] + 1", "B=unknown(1) * 2", "C=3")
        Assert.Equal({"A", "B"}, lSheet.Failed)
        Assert.Equal(3.0, Result(lSheet, "C"))
    End Sub

    <Fact>
    Public Sub BesselAndHyperbolicFunctionsGiveTheirValues()
        Dim lSheet = Evaluate(New TestSheet(), "J=jn(2, 1)", "T=tanh(800)")
        ' J2(1) must match to eight places. tanh(800) must come out as exactly 1.0.
        Assert.Equal(0.1149034849, CDbl(Result(lSheet, "J")), 8)
        Assert.Equal(1.0, CDbl(Result(lSheet, "T")))
    End Sub

    <Fact>
    Public Sub ExpressionTakesTheParameterValueTheHostSupplies()
        Dim lExpression As IExpression = New Expression("[x] * 2")
        ' The handler answers every parameter with 21.0, so [x] * 2 = 42.
        AddHandler lExpression.EvaluateParameter, Sub(aName As String, aArgs As IParameterArgs) aArgs.Result = 21.0
        Assert.Equal(42.0, CDbl(lExpression.Evaluate()))
    End Sub

    <Fact>
    Public Sub InvalidFormulaIsRejected()
        ' A syntax error surfaces as NCalc's EvaluationException from Evaluate; it is not reported
        ' through ExpressionFailed.
        Assert.Throws(Of Global.NCalc.EvaluationException)(Sub() Evaluate(New TestSheet(), "A=1 + * 2"))
    End Sub
End Class

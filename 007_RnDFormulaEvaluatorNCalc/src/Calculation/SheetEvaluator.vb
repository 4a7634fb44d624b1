' Evaluates NCalc formulas attached to sheet cells and writes their results back to the sheet.
' Formulas are stored per cell id, and each is wired with handlers that resolve bracketed
' parameters and unknown function calls through the sheet; each also gets the constants Pi and E.
' Evaluation runs over all stored formulas in passes. Cells that fail or give no result are
' retried as long as a pass makes progress, so a formula can succeed once the cells it reads have
' been filled. When a pass makes no progress, the sheet is told which cells failed and decides
' whether another attempt is made.
Imports System.Globalization
Imports NCalc
Imports NCalc.Domain
Imports RnD.Calculation
Imports System.Runtime.CompilerServices

Namespace Calculation
Public Class SheetEvaluator
    Implements ISheetEvaluator

    Const PI As Double = 3.14159265358979323846
    Const E As Double = 2.71828182845904523536
    ''' <summary>
    ''' Keyed by cell id, with one expression per cell, which is replaced when the cell gets a new
    ''' formula.
    ''' </summary>
    Protected Property Expressions As Dictionary(Of String, CellExpression) = New Dictionary(Of String, CellExpression)


    Private Sheet As ISheet


    Public Sub New(aSheet As ISheet)
        MyBase.New()
        Sheet = aSheet
    End Sub

    ''' <summary>
    ''' Registers each cell and formula pair, with Item2 as the formula text, then evaluates every
    ''' stored expression, including those registered by earlier calls.
    ''' </summary>
    Public Sub Evaluate(aCalculatedCells As IEnumerable(Of Tuple(Of ICellBase, String))) Implements ISheetEvaluator.Evaluate

        For Each aCell In aCalculatedCells

            Dim id = aCell.Item2
            AddOrSetCalculationFormula(aCell.Item1, id)
        Next


        ' Calculate absolutely everything
        EvaluateFunctions()
    End Sub
    Public Sub AddOrSetCalculationFormula(aCell As ICellBase, aCalculationFormula As String) Implements ISheetEvaluator.AddOrSetCalculationFormula

        ' Dictionary.Add throws on an existing key, so an earlier formula for the same cell is
        ' dropped first and its handlers go with it.
        If Expressions.ContainsKey(aCell.Id) Then
            Expressions.Remove(aCell.Id)
        End If
        Dim Expression = New CellExpression(aCalculationFormula, aCell)
        InjectSpecialFunctions(Expression)
        ' Pi and E are plain parameters on each new expression, so formulas can use them by name.
        Expression.Parameters.Add("Pi", PI)
        Expression.Parameters.Add("E", E)
        Expressions.Add(aCell.Id, Expression)
    End Sub
    Public Sub EvaluateFunctions() Implements ISheetEvaluator.EvaluateFunctions
        EvaluateFunctions(Expressions)
    End Sub

    Private Sub EvaluateFunctions(aDictionaryOfExpressions As Dictionary(Of String, CellExpression))

        ' Taken before the loop so that the count of failures can show whether this pass resolved
        ' at least one expression.
        Dim expressionCount = aDictionaryOfExpressions.Count
        Dim failed = New Dictionary(Of String, CellExpression)
        For Each kvp In aDictionaryOfExpressions
            Dim expression As CellExpression = kvp.Value, key As String = kvp.Key
            Try
                Dim result = expression.Evaluate()

                Dim stringValueSet = GetValueTypeForResult(expression.ValueSetHandler.StringValue)
                Dim rawValueSet = GetValueTypeForResult(expression.ValueSetHandler.RawValue)
                ' A Nothing result still counts as success when the value set handler holds a
                ' string value; only when both are missing is the cell marked for retry.
                If result Is Nothing AndAlso stringValueSet.IsEmpty Then
                    failed.Add(key, expression)
                Else
                    'in a controlever tárolt értéket felülvágja a szám bejegyzés tartalma
                    Sheet.AddResult(expression.Cell, GetValueTypeForResult(result), stringValueSet, rawValueSet)
                End If

            Catch ex As Exception
                ' Exceptions, including UnresolvedValueException from the parameter handler, mark
                ' the cell for retry instead of aborting the pass.
                failed.Add(key, expression)
            End Try
        Next

        ' Retry while progress is made. Example: A reads B and B reads C; pass one stores C and
        ' fails A and B (2 of 3), pass two stores B, and pass three stores A. Each such recursion
        ' works on a strictly smaller set.
        If failed.Any() AndAlso expressionCount <> failed.Count Then
            EvaluateFunctions(failed)
        ElseIf failed.Any() Then

            ' No expression succeeded in this pass, so every failed cell is reported, and then the
            ' sheet decides whether a further attempt is made.
            For Each p In failed
                Sheet.ExpressionFailed(p.Value.Cell)
            Next

            If Sheet.ShouldRecalculate(failed.Values.Select(Function(aExp) aExp.Cell).ToList) Then
                EvaluateFunctions(failed)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Maps a raw NCalc result to the sheet's value types. Nothing becomes the shared EmptyValue,
    ''' while strings, booleans and decimals keep their kind. Anything else is converted to Double,
    ''' so Integer 3 becomes NumericValue 3.0.
    ''' </summary>
    Private Function GetValueTypeForResult(aResult As Object) As IValueType
        If aResult Is Nothing Then
            Return EmptyValue.Instance
        End If
        If TypeOf aResult Is String Then
            Return New StringValue(aResult.ToString())
        ElseIf TypeOf aResult Is Boolean Then
            Return New BooleanValue(CBool(aResult))
        ElseIf TypeOf aResult Is Boolean? Then
            Return New BooleanValue(CType(aResult, Boolean?))
        ElseIf TypeOf aResult Is Decimal Then
            Return New DecimalValue(Convert.ToDecimal(aResult, CultureInfo.InvariantCulture))
        ElseIf TypeOf aResult Is Decimal? Then
            Return New DecimalValue(If(aResult Is Nothing, CType(Nothing, Decimal?), (Convert.ToDecimal(aResult, CultureInfo.InvariantCulture))))
        Else
            Return New NumericValue(Convert.ToDouble(aResult, CultureInfo.InvariantCulture))
        End If
    End Function

    Private Sub InjectSpecialFunctions(aExpression As CellExpression)

        AddHandler aExpression.EvaluateFunction,
            Sub(name As String, ByVal arguments As FunctionArgs, ByVal valueSetHandler As IValueSetHandler, ByVal aCalculatedCell As ICellBase)
                TryExecuteCustomFunction(name, arguments, valueSetHandler, aCalculatedCell)
            End Sub

        AddHandler aExpression.EvaluateParameter,
            Sub(name As String, ByVal arguments As ParameterArgs)
                ' name is the name of the parameter, eg [My Parameter] name is My Parameter
                Dim variable = Sheet.GetVariable(name)
                ' An unresolved variable aborts this evaluation; the exception reaches the catch
                ' in EvaluateFunctions, so the cell is retried on a later pass.
                If Not variable.WrappedValue.IsResolved Then 'Ha mégnincs eredménye és számítani sem fogom, akkor sose lesz, dobok egy kivételt, bár 
                    Throw New UnresolvedValueException() 'Ezek biztosan nem voltak definiálva. Vagy fixen él a számítás, de akkor sem volt eredmény
                Else
                    ' A resolved but empty variable leaves the parameter without a result.
                    If variable.WrappedValue.IsEmpty Then
                        arguments.HasResult = False
                    Else
                        arguments.Result = variable.WrappedValue.GetValue()
                        arguments.HasResult = True
                    End If
                End If

            End Sub

    End Sub

    ''' <summary>
    ''' Builds sheet arguments from the call's parameters and hands the function to the sheet. Plain
    ''' identifiers are passed as sheet variables, with the variable name as ContextId; other
    ''' parameters are evaluated first and then wrapped. Any empty identifier or Nothing value stops
    ''' early with no result.
    ''' </summary>
    Public Sub TryExecuteCustomFunction(aFunctionName As String, args As FunctionArgs, valueSetHandler As IValueSetHandler, aCalculatedCell As ICellBase)

        Dim resultParams = New List(Of ICellCalculationArgument)
        Dim result As IValueType
        For Each parameter As Global.NCalc.Expression In args.Parameters
            Dim argument = New CellCalculationArgument
            If TypeOf parameter.ParsedExpression Is Identifier Then
                Dim id = CTypeDynamic(Of Identifier)(parameter.ParsedExpression)
                Dim variable = Sheet.GetVariable(id.Name)
                If variable.WrappedValue.IsEmpty Then
                    args.Result = Nothing
                    args.HasResult = False
                    Return
                End If
                argument.ContextId = variable.Name
                argument.Value = variable.WrappedValue
            Else

                Dim parameterValue = parameter.Evaluate()
                If parameterValue Is Nothing Then
                    args.Result = Nothing
                    args.HasResult = False
                    Return
                Else
                    argument.ContextId = Nothing
                    argument.Value = GetValueTypeForResult(parameterValue)
                End If
            End If

            resultParams.Add(argument)
        Next
        ' Reached only when every argument has a value.
        result = Sheet.EvaluateFunction(aFunctionName, resultParams, valueSetHandler, aCalculatedCell)

        ' An empty function result is reported to NCalc as no result rather than as a value.
        If result.IsEmpty Then
            args.Result = Nothing
            args.HasResult = False
        Else
            args.Result = result.GetValue()
            args.HasResult = True
        End If
    End Sub

End Class



End Namespace

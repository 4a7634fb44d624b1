' Holds calculated method cells keyed by Id and records their results, adding each cell to the
' successful set once it reports itself resolved. Custom function calls from formulas go to the
' injected method-cell resolver together with the calling cell and the ids of the variable cells
' behind each argument. After each call the value-set handler must report the function as found,
' or evaluation stops with an exception.
Imports CalculationParser
Imports RnD.AntlrFormulaParser
Imports RnD.Calculation
Imports Telerik.Web.UI

Namespace Calculation

    Public Class MethodSheet
        Inherits SheetBaseWithResolver

        Private MethodCellCustomFunctionResolver As IMethodCellCustomFunctionResolver

        ''' <summary>
        ''' The sheet finds its cells by Id, so two cells with one Id make ToDictionary throw.
        ''' </summary>
        Public Sub New(aCalculatedCells As IEnumerable(Of ICalculatedCell), aVariableReplacer As IVariableReplacer, aVariableResolver As IVariableResolver, aCustomFunctionResolver As IMethodCellCustomFunctionResolver)
            MyBase.New(aCalculatedCells.ToDictionary(Function(x) x.Id), aVariableReplacer, aVariableResolver)
            MethodCellCustomFunctionResolver = aCustomFunctionResolver
        End Sub

        Public Overrides Sub AddResult(aCell As ICellBase, aResult As IValueType, aStringValueSet As IValueType, aRawValueSet As IValueType)

            ' The cast requires every cell that receives a result to implement
            ' ICalculatedMethodCell, or an InvalidCastException is thrown.
            Dim lMethodCell = CType(CalculationCells(aCell.Id), ICalculatedMethodCell)
            lMethodCell.SetResultWithStringAndRaw(aResult, aStringValueSet, aRawValueSet)
            ' A cell can receive results more than once, so the Contains check keeps
            ' SuccessFullCells free of duplicates; unresolved cells are never added.
            If lMethodCell.Resolved AndAlso Not SuccessFullCells.Contains(lMethodCell) Then

                SuccessFullCells.Add(lMethodCell)

            End If

        End Sub

        Public Overrides Function EvaluateFunction(aFunctionName As String, aArguments As List(Of ICellCalculationArgument), aValueSetHandler As IValueSetHandler, aCalculatedCell As ICellBase) As IValueType
            Dim lMethocell As ICalculatedCell = CalculationCells(aCalculatedCell.Id)
            ' Names are built in the same order as the values on the next line, so index i of both
            ' lists describes the same argument; an argument not backed by a variable cell gets
            ' Nothing.
            Dim lArgumentNames As List(Of String) = aArguments.Select(Function(x) GetMethodCellId(x.ContextId)).ToList()
            Dim lArguments As List(Of IValueType) = aArguments.Select(Function(x) x.Value).ToList

            Dim lReturnValue As IValueType = EmptyValue.Instance

            If lMethocell IsNot Nothing Then
                lReturnValue = MethodCellCustomFunctionResolver.Execute(aFunctionName, lArguments, lArgumentNames, lMethocell, aValueSetHandler)
            End If
            ' The check runs after the resolver call, so an unknown function name raises an
            ' exception instead of quietly returning EmptyValue.
            If aValueSetHandler.FunctionFound = False Then
                Throw New Exception($"Function name '{aFunctionName}' was not found!")
            End If

            Return lReturnValue

        End Function


        ''' <summary>
        ''' Maps the replaced variable id back to its original parse tree, resolves the base object
        ''' and returns that object's Id only when it is an IVariableCell. Blank input, an
        ''' unresolved object or any other evaluator kind gives Nothing.
        ''' </summary>
        Private Function GetMethodCellId(aVariableId As String) As String
            If String.IsNullOrWhiteSpace(aVariableId) Then
                Return Nothing
            End If
            Dim lVariableId As VariableContext = VariableReplacer.GetOriginalVariableParseTree(aVariableId)

            Dim lBaseObject As IVariableEvaluator = VariableResolver.GetBaseObject(lVariableId)

            If lBaseObject Is Nothing Then
                Return Nothing
            End If

            If TypeOf lBaseObject Is IVariableCell Then
                Return CType(lBaseObject, IVariableCell).Id
            End If

            Return Nothing

        End Function

    End Class

End Namespace

' Rewrites a formula so each Bom column name and each Header property path points at a given Bom
' and row. ExpandBomCells lexes and parses the formula with one error listener shared by lexer and
' parser, and throws SyntaxErrorException if it recorded anything. It then walks the tree with
' BomCellVariableListener, which records one token-range replacement per qualifying variable.
' ReplaceTokenIntervals joins the tokens and replacements back into text. A variable is first
' checked as a column, and only if that fails is it tested for a Header root.
Imports RnD.Model.EF
Imports RnD.Common
Imports Antlr4.Runtime
Imports Antlr4.Runtime.Misc
Imports Antlr4.Runtime.Tree
Imports System.Collections.Generic

Namespace Calculation
''' <summary>
''' Expands only Bom columns in formula
''' </summary>
''' <remarks></remarks>
Public Class BomCellVariableExpander
    Inherits FormulaPreProcessorBase

    ''' <summary>
    ''' Decides which variable texts count as Bom columns, and so get a row index.
    ''' </summary>
    Private mValidator As IBomColumnValidator

    Public Sub New(aValidator As IBomColumnValidator)
        mValidator = aValidator
    End Sub

    Public Function ExpandBomCells(ByVal aFormula As String, ByVal aRowNumber As Integer, ByVal aBomId As String) As String
        Dim errorListener As New SheetErrorListener
        Dim tokens = GetTokens(aFormula, errorListener)

        ' The parser reads the same token stream, so token indexes recorded by the listener line
        ' up with the token list used at the replacement step.
        Dim tree = GetParser(tokens, errorListener).formula

        ' Checked after parsing, because lexer and parser both report into this listener while the
        ' formula is consumed.
        If errorListener.HasErrors Then
            Throw New SyntaxErrorException(errorListener.Errors)
        End If

        Dim listener As BomCellVariableListener = New BomCellVariableListener(mValidator, aRowNumber, aBomId)

        'here we get a list of by-interval replacements. 
        ParseTreeWalker.Default.Walk(listener, tree)
        ' By now the parser has filled the stream, so the list holds every token of the formula.
        Dim replaced As List(Of String) = ReplaceTokenIntervals(listener.GetPartsToReplace(), tokens.GetTokens().ToList())
        Return String.Join("", replaced)
    End Function

    ''' <summary>
    ''' Класс, анализирующий переменные в формуле, заменяет ячейки Bom через их полные названия
    ''' ColumnName => BomName[rownumber].ColumnName
    ''' Header.Number => BomName.Header.Number
    ''' </summary>
    ''' <remarks></remarks>
    Private Class BomCellVariableListener
        Inherits CalculationBaseListener

        Dim mValidator As IBomColumnValidator
        Private mRowNumber As Integer
        Private mBomId As String

        Private replaceIntervals As New List(Of ReplaceInterval)
        ''' <summary>
        ''' Holds no state, so one shared instance serves all listeners.
        ''' </summary>
        Private Shared mIsHeaderPropertyVisitor As New IsHeaderPropertyVisitor

        Public Function GetPartsToReplace() As List(Of ReplaceInterval)
            Return replaceIntervals
        End Function

        Public Sub New(aValidator As IBomColumnValidator, aRowNumber As Integer, aBomId As String)
            mValidator = aValidator
            mRowNumber = aRowNumber
            mBomId = aBomId
        End Sub

        Public Overrides Sub EnterVariable(<NotNull> context As CalculationParser.VariableContext)
            Dim variable As String = context.GetText()
            Dim newVariable As String = Nothing

            If mValidator.IsValidColumn(variable) Then
                ' With aBomId "B", row 3 and column "Qty", this gives "B[3].Qty".
                newVariable = mBomId + "[" + mRowNumber.ToString() + "]." + variable
            Else
                ' Reached only for non-columns; with aBomId "B", "Header.Number" becomes
                ' "B.Header.Number".
                If mIsHeaderPropertyVisitor.VisitVariable(context) Then
                    newVariable = mBomId + "." + variable
                End If
            End If

            ' Variables matching neither rule get no interval and stay as written.
            If newVariable IsNot Nothing Then
                ' The interval covers every token from the variable's first to last, so a dotted
                ' path is replaced as one unit.
                replaceIntervals.Add(New ReplaceInterval() With {
                    .StartToken = context.Start.TokenIndex,
                    .EndToken = context.Stop.TokenIndex,
                    .Replacement = newVariable})
            End If
        End Sub

        ''' <summary>
        ''' Answers whether a variable's path starts at Header by following variableexpr down
        ''' through property accessors to a simple variable.
        ''' </summary>
        Private Class IsHeaderPropertyVisitor
            Inherits CalculationBaseVisitor(Of Boolean)

            Public Overrides Function VisitVariable(<NotNull> context As CalculationParser.VariableContext) As Boolean
                Return Visit(context.variableexpr())
            End Function

            Public Overrides Function VisitPropertyaccessor(<NotNull> context As CalculationParser.PropertyaccessorContext) As Boolean
                'Проверяем, что это точно обращение к Header
                If Visit(context.variableexpr()) Then
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Overrides Function VisitSimplevar(<NotNull> context As CalculationParser.SimplevarContext) As Boolean
                ' Exact, case-sensitive comparison of the identifier text.
                If context.ID().GetText() = "Header" Then
                    Return True
                Else
                    Return False
                End If
            End Function
        End Class

    End Class
End Class
End Namespace

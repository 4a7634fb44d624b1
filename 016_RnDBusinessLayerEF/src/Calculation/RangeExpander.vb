' Rewrites a formula so that each variable referring to a ranged property becomes a
' comma-separated list of individual references. The formula is lexed and parsed, and a syntax
' error throws SyntaxErrorException. The nested listener then walks the tree and collects token
' intervals paired with replacement text. ReplaceTokenIntervals splices those replacements into
' the original token list, and the parts are joined back into a string.
Imports Antlr4.Runtime
Imports Antlr4.Runtime.Misc
Imports Antlr4.Runtime.Tree

Namespace Calculation
    Public Class RangeExpander
        Inherits FormulaPreProcessorBase
        Implements IRangeExpander

        ''' <summary>
        ''' One listener is kept per expander and reused for every formula, so its collected
        ''' intervals must be reset at each call.
        ''' </summary>
        Private listener As RangeExpandListener

        Public Sub New(aVariableResolver As VariableResolver)
            listener = New RangeExpandListener(aVariableResolver)
        End Sub

        Public Function ExpandRange(aFormula As String) As String Implements IRangeExpander.ExpandRange

            'lexer
            Dim lSheetErrorListener As New SheetErrorListener
            Dim tokens As CommonTokenStream = GetTokens(aFormula, lSheetErrorListener)

            Dim parser As CalculationParser
            Dim tree As CalculationParser.FormulaContext
            parser = DirectCast(GetParser(tokens, lSheetErrorListener), CalculationParser)
            tree = parser.formula
            If lSheetErrorListener.HasErrors Then
                Throw New SyntaxErrorException(lSheetErrorListener.Errors)
            End If


            ' Clear starts a fresh list, so intervals found in the previous formula are not
            ' spliced into this one.
            listener.Clear()
            ParseTreeWalker.Default.Walk(listener, tree)

            Dim lNewParts = ReplaceTokenIntervals(listener.GetPartsToReplace(), tokens.GetTokens.ToList)

            Return String.Join("", lNewParts)

        End Function

        Public Class RangeExpandListener
            Inherits CalculationBaseListener

            Private tokenIntervals As New List(Of ReplaceInterval)
            Private VariableResolver As VariableResolver

            Public Sub New(aVariableResolver As VariableResolver)
                MyBase.New
                VariableResolver = aVariableResolver
            End Sub

            Public Sub Clear()
                tokenIntervals = New List(Of ReplaceInterval)
            End Sub

            Public Function GetPartsToReplace() As List(Of ReplaceInterval)
                Return tokenIntervals
            End Function

            ''' <summary>
            ''' The interval is taken as half-open, from a inclusive to b exclusive. Example: a=2,
            ''' b=5 and template "X{0}" give "X2,X3,X4". When b&lt;=a the result is Nothing and the
            ''' variable stays unchanged.
            ''' </summary>
            Private Function ExpandVariable(aInterval As Interval, aTemplate As String) As String

                If aInterval.b <= aInterval.a Then
                    Return Nothing
                End If

                Dim lOut = String.Format(aTemplate, aInterval.a)

                For i = aInterval.a + 1 To aInterval.b - 1
                    Dim lItem = String.Format(aTemplate, i)
                    lOut &= "," & lItem
                Next

                Return lOut
            End Function

            Public Overrides Sub EnterVariable(<NotNull> context As CalculationParser.VariableContext)
                Dim lBaseObj = VariableResolver.GetBaseObject(context)
                ' Only base objects with ranged properties (a BOM info field's columns) are
                ' expanded; their GetValue has no terminal value, so the kind is told by type.
                If Not TypeOf lBaseObj Is IHasRangedProperties Then
                    Return
                End If

                Dim lRanged = DirectCast(lBaseObj, IHasRangedProperties)

                ' Item1 says whether a range applies, Item2 is the index interval, and Item3 is
                ' the format template with {0} standing for the index.
                Dim lRange = lRanged.GetRangeAndTemplate(context) 'get range & template from object & context

                'expand
                If lRange.Item1 Then
                    Dim lExpanded = ExpandVariable(lRange.Item2, lRange.Item3)
                    If Not lExpanded Is Nothing Then
                        ' The whole variable, from its first token to its last, is replaced by the
                        ' expanded list.
                        tokenIntervals.Add(New ReplaceInterval() With {.StartToken = context.Start.TokenIndex,
                                                                       .EndToken = context.Stop.TokenIndex,
                                                                       .Replacement = lExpanded})
                    End If
                End If
            End Sub

        End Class
    End Class
End Namespace

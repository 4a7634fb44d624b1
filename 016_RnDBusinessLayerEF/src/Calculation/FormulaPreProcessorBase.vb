' Shared base for formula preprocessors. It gives access to the lexer and parser through one
' AntlrParser instance, plus a helper that splices replacement strings into a token sequence.
Imports System.IO
Imports Antlr4.Runtime
Imports RnD.Common.Enums
Imports PostSharp.Aspects

Namespace Calculation
Public Class FormulaPreProcessorBase
    Public Class ReplaceInterval
        Public Property StartToken As Integer

        Public Property EndToken As Integer

        Public Property Replacement As String

    End Class

    ''' <summary>
    ''' Shared by GetTokens and GetParser.
    ''' </summary>
    Private AntlrParser As New AntlrParser()

    Protected Function GetTokens(aString As String, aErrorListener As IAntlrErrorListener(Of Integer)) As CommonTokenStream
        Return AntlrParser.GetTokens(aString, aErrorListener)
    End Function

    Protected Function GetParser(aTokens As CommonTokenStream, aErrorListener As IAntlrErrorListener(Of IToken)) As Global.Calculation.ClsCalculationParser
        Return AntlrParser.GetParser(aTokens, aErrorListener)
    End Function

    ''' <summary>
    ''' The writer is flushed but not disposed, because disposing a StreamWriter also closes the
    ''' MemoryStream under it. Position is reset so that reading starts at the first byte.
    ''' </summary>
    Protected Shared Function GenerateStreamFromString(s As String) As Stream
        Dim stream As New MemoryStream
        Dim writer As New StreamWriter(stream)
        writer.Write(s)
        writer.Flush()
        stream.Position = 0
        Return stream
    End Function


    ''' <summary>
    ''' Replaces token intervals provided with given strings in the token stream
    ''' </summary>
    ''' <param name="aIntervalsToReplace">Replacement intervals. They must be disjunct and sorted in order of StartToken</param>
    Protected Function ReplaceTokenIntervals(aIntervalsToReplace As List(Of ReplaceInterval), lOldTokens As List(Of IToken)) As List(Of String)
        Dim lFinalTokens As New List(Of String)
        Dim startToken As Integer
        ' i indexes the intervals, ii the tokens.
        Dim i% = 0
        With aIntervalsToReplace
            Dim ii As Integer = 0
            While ii < lOldTokens.Count
                ' Once the intervals are used up, the remaining tokens are copied except the last
                ' one. For example, with tokens a, +, Material and one more, and an interval 2..2,
                ' the result is a, +, the replacement, and nothing after it.
                If i > .Count - 1 Then
                    lFinalTokens.AddRange(lOldTokens.GetRange(ii, lOldTokens.Count - ii - 1).Select(Function(x) x.Text))
                    ii = lOldTokens.Count
                Else
                    With .Item(i)
                        startToken = .StartToken
                        Dim endToken As Integer = .EndToken
                        ' Copies the untouched tokens before the interval. An interval that starts
                        ' before ii gives a negative count, and GetRange throws.
                        lFinalTokens.AddRange(lOldTokens.GetRange(ii, startToken - ii).Select(Function(x) x.Text))
                        lFinalTokens.Add(.Replacement)
                        ' Jumps past the replaced tokens, so their texts are never copied.
                        ii = endToken + 1
                    End With
                    i = i + 1
                End If
            End While
        End With
        Return lFinalTokens
    End Function

End Class
End Namespace

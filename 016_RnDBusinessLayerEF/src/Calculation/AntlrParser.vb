' Turns a formula string into ANTLR lexer and parser objects for the calculation grammar.
' GetTokens wraps the text in an in-memory stream, runs it through the generated lexer and returns
' a token stream. GetParser puts the generated parser over a given token stream, with the caller's
' listener attached and parse-tree building switched on.
Imports System.IO
Imports Antlr4.Runtime
Imports Antlr4.Runtime.Tree
Imports Antlr4.Runtime.Atn
Imports Antlr4.Runtime.Dfa


Namespace Calculation
    Public Class AntlrParser
        Public Function GetTokens(aString As String, ByVal aErrorListener As IAntlrErrorListener(Of Integer)) As CommonTokenStream
            Dim inputStream As AntlrInputStream = New AntlrInputStream(GenerateStreamFromString(aString))
            Dim lexer As Global.Calculation.ClsCalculationLexer = New Global.Calculation.ClsCalculationLexer(inputStream)
            lexer.AddErrorListener(aErrorListener)

            ' The token stream pulls tokens from the lexer on demand, so lexer errors reach the
            ' listener only while the parser consumes tokens.
            Dim tokens As CommonTokenStream = New CommonTokenStream(lexer)

            Return tokens
        End Function

        Public Function GetParser(aTokens As CommonTokenStream, ByVal aErrorListener As IAntlrErrorListener(Of IToken)) As Global.Calculation.ClsCalculationParser
            Dim parser As Global.Calculation.ClsCalculationParser = New Global.Calculation.ClsCalculationParser(aTokens)
            parser.AddErrorListener(aErrorListener)

            ' Keeping the tree lets listeners and visitors walk the rule contexts after parsing.
            parser.BuildParseTree = True
            Return parser
        End Function

        Protected Shared Function GenerateStreamFromString(s As String) As Stream
            Dim stream = New MemoryStream()
            Dim writer = New StreamWriter(stream)
            writer.Write(s)
            writer.Flush()
            ' Rewinding is needed because writing leaves the position at the end, and the input
            ' stream would then read nothing.
            stream.Position = 0
            Return stream
        End Function
    End Class
End Namespace

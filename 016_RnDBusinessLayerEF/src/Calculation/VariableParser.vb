' Parses a variable expression with the ANTLR-generated CalculationParser, starting at its
' variable rule. It returns the parse tree, or throws a SyntaxErrorException carrying the
' collected errors.
Namespace Calculation
    Public Class VariableParser

        Private AntlrParser As New AntlrParser

        Public Function GetVariableParseTree(varExpr As String) As CalculationParser.VariableContext
            Dim lListener As New SheetErrorListener
            Dim lTokenStream As Antlr4.Runtime.CommonTokenStream = Me.AntlrParser.GetTokens(varExpr, lListener)
            Dim lParser As CalculationParser = Me.AntlrParser.GetParser(lTokenStream, lListener)
            Dim lVariableContext As CalculationParser.VariableContext = lParser.variable
            ' The same listener is given to both tokenizing and parsing, and it is checked only
            ' after the variable rule has run, so errors from both stages are reported together.
            If lListener.HasErrors Then
                Throw New SyntaxErrorException(lListener.Errors)
            End If
            Return lVariableContext
        End Function

    End Class
End Namespace

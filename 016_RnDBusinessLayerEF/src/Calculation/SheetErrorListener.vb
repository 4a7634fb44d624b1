' Gathers syntax errors from both the lexer, which reports integer symbols, and the parser, which
' reports tokens, into one list. One instance can be attached to both, and callers check HasErrors
' once after parsing. Each report appends one SyntaxError entry.
Imports Antlr4.Runtime
Imports System.Collections.Generic

Namespace Calculation
    Public Class SheetErrorListener
        Implements IAntlrErrorListener(Of Integer)
        Implements IAntlrErrorListener(Of Antlr4.Runtime.IToken)

        Private mErrors As List(Of SyntaxError)

        ''' <summary>
        ''' The list is created on first read, so this never returns Nothing and HasErrors reduces
        ''' to a count check.
        ''' </summary>
        Public ReadOnly Property Errors() As List(Of SyntaxError)
            Get
                If mErrors Is Nothing Then
                    mErrors = New List(Of SyntaxError)
                End If

                Return mErrors
            End Get
        End Property

        Public ReadOnly Property HasErrors() As Boolean
            Get
                If Errors Is Nothing Then
                    Return False
                End If

                If Errors.Count = 0 Then
                    Return False
                End If

                Return True
            End Get
        End Property

        ''' <summary>
        ''' This is the parser-side callback: Implements binds it to the token interface's
        ''' SyntaxError despite its name.
        ''' </summary>
        Public Sub ParseError(ByVal recognizer As Antlr4.Runtime.IRecognizer, ByVal offendingSymbol As Antlr4.Runtime.IToken, ByVal line As Integer, ByVal charPositionInLine As Integer, ByVal msg As String, ByVal e As Antlr4.Runtime.RecognitionException) Implements IAntlrErrorListener(Of Antlr4.Runtime.IToken).SyntaxError
            Errors.Add(New SyntaxError())
        End Sub

        Public Sub SyntaxError(ByVal recognizer As Antlr4.Runtime.IRecognizer, ByVal offendingSymbol As Integer, ByVal line As Integer, ByVal charPositionInLine As Integer, ByVal msg As String, ByVal e As Antlr4.Runtime.RecognitionException) Implements IAntlrErrorListener(Of Integer).SyntaxError
            Errors.Add(New SyntaxError())
        End Sub
    End Class
End Namespace

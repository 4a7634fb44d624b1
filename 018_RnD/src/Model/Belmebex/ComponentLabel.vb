' Holds a label as an ordered, mutable list of tokens. Chainable methods append text, tokens and
' line breaks or strip edge spaces, and each returns the same label. Output is produced on demand
' by passing the current tokens to a generation strategy: plain text, HTML, or one the caller
' supplies. Text and Html instead return the strings given at construction and are not updated by
' appends.
Imports RnD.Common.Enums
Namespace Model.Belmebex
Public Class ComponentLabel
    Implements IComponentLabel

    Private mLanguage As String
    Private mTokens As List(Of ILabelToken)
    Private mText As String
    Private mHtml As String

    ''' <summary>
    ''' Keeps the caller's token list itself. The Append methods and the trims change it in place,
    ''' so it must not be Nothing.
    ''' </summary>
    Friend Sub New(aTokens As List(Of ILabelToken), aText As String, aHtml As String, aLanguage As String)
        mTokens = aTokens
        mText = aText
        mHtml = aHtml
        mLanguage = aLanguage
    End Sub

    Public ReadOnly Property Language As String Implements IComponentLabel.Language
        Get
            Dim lang As String
            If String.IsNullOrWhiteSpace(mLanguage) Then
                lang = "Default"
            Else
                lang = mLanguage
            End If
            Return lang
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list, so changes made through it also change what ToString and ToHtml
    ''' produce.
    ''' </summary>
    Public ReadOnly Property Tokens As List(Of ILabelToken) Implements IComponentLabel.Tokens
        Get
            Return mTokens
        End Get
    End Property

    Public ReadOnly Property Text As String Implements IComponentLabel.Text
        Get
            Return mText
        End Get
    End Property

    Public ReadOnly Property Html As String Implements IComponentLabel.Html
        Get
            Return mHtml
        End Get
    End Property

    ''' <summary>
    ''' Wraps the text in a plain token of type "String" with default style.
    ''' </summary>
    Public Function Append(aString As String) As IComponentLabel Implements IComponentLabel.Append
        Append(New LabelToken(aString))
        Return Me
    End Function

    Public Function Append(aToken As ILabelToken) As IComponentLabel Implements IComponentLabel.Append
        mTokens.Add(aToken)
        Return Me
    End Function

    Public Function AppendRange(aTokens As List(Of ILabelToken)) As IComponentLabel Implements IComponentLabel.AppendRange
        mTokens.AddRange(aTokens)
        Return Me
    End Function

    Public Function AppendNewLine(aString As String) As IComponentLabel Implements IComponentLabel.AppendNewLine
        Return AppendNewLine(New LabelToken(aString))
    End Function

    ''' <summary>
    ''' Puts a line-break token before the given token, so that token starts the new line.
    ''' </summary>
    Public Function AppendNewLine(aToken As ILabelToken) As IComponentLabel Implements IComponentLabel.AppendNewLine
        AppendNewLine()
        mTokens.Add(aToken)
        Return Me
    End Function

    Public Function AppendNewLine() As IComponentLabel Implements IComponentLabel.AppendNewLine
        ' The break is a plain "String" token holding vbNewLine, and HTMLLabelStrategy turns
        ' exactly this shape into a paragraph break.
        mTokens.Add(New LabelToken(vbNewLine))
        Return Me
    End Function

    Public Function TrimStart() As IComponentLabel Implements IComponentLabel.TrimStart
        If mTokens.Any() Then
            ' Removes leading tokens whose value is exactly one space. It stops at the first
            ' Nothing token or any other value, so a token such as "  " or " milk" is kept whole.
            While mTokens.Any() AndAlso mTokens.First IsNot Nothing AndAlso mTokens.First.Value = " "
                mTokens.RemoveAt(0)
            End While
        End If
        Return Me
    End Function

    Public Function TrimEnd() As IComponentLabel Implements IComponentLabel.TrimEnd
        If mTokens.Any() Then
            ' Mirrors TrimStart from the end: the tokens "a", " ", " " become just "a".
            While mTokens.Any() AndAlso mTokens.Last IsNot Nothing AndAlso mTokens.Last.Value = " "
                mTokens.RemoveAt(mTokens.Count - 1)
            End While
        End If
        Return Me
    End Function

    Public Overloads Function ToString(aGenerationStrategy As ILabelTextGenerationStrategy) As String Implements IComponentLabel.ToString
        ' A missing strategy yields an empty string rather than an error.
        If aGenerationStrategy IsNot Nothing Then
            Return aGenerationStrategy.Generate(mTokens)
        End If
        Return String.Empty
    End Function

    Public Overrides Function ToString() As String Implements IComponentLabel.ToString
        ' Concatenates the token values in order, ignoring style and type.
        Dim stringStrategy As New StringLabelStrategy
        Return stringStrategy.Generate(mTokens)
    End Function

    Public Function ToHtml() As String Implements IComponentLabel.ToHtml
        ' Built fresh from the current tokens, so it can differ from Html once tokens have been
        ' appended.
        Dim HTMLStrategy As New HTMLLabelStrategy
        Return HTMLStrategy.Generate(mTokens)
    End Function

End Class
End Namespace

' Renders label tokens as HTML. Each token is wrapped in the tag that matches its style, and plain
' newline tokens become paragraph breaks. The whole result is enclosed in a single paragraph.
Imports System.Text
Imports RnD.Common.Enums

Namespace Model.Belmebex
Public Class HTMLLabelStrategy
    Implements ILabelTextGenerationStrategy

    Private Const STRONG_TEMPLATE As String = "<strong>{0}</strong>"
    Private Const ITALIC_TEMPLATE As String = "<em>{0}</em>"
    Private Const UNDERLINE_TEMPLATE As String = "<span style=""text-decoration:underline;"">{0}</span>"
    Private Const LINE_TEMPLATE As String = "<p>{0}</p>"
    Private Const LINE_BREAK As String = "</p><p>"

    Public Function Generate(aTextTokens As List(Of ILabelToken)) As String Implements ILabelTextGenerationStrategy.Generate
        Dim labelTextBuilder As New StringBuilder
        For Each token As ILabelToken In aTextTokens
            ' Only a newline of type "String" closes and reopens the paragraph, so "A", newline,
            ' "B" gives <p>A</p><p>B</p>. A newline carried by any other token type is styled like
            ' ordinary text.
            If token.Type = "String" AndAlso token.Value = vbNewLine Then
                labelTextBuilder.Append(LINE_BREAK)
            Else

                ' A style outside these four cases adds nothing for that token.
                Select Case token.Style
                    Case TokenStyle.Default
                        labelTextBuilder.Append(token.Value)
                    Case TokenStyle.Bold
                        labelTextBuilder.AppendFormat(STRONG_TEMPLATE, token.Value)
                    Case TokenStyle.Italic
                        labelTextBuilder.AppendFormat(ITALIC_TEMPLATE, token.Value)
                    Case TokenStyle.Underline
                        labelTextBuilder.AppendFormat(UNDERLINE_TEMPLATE, token.Value)
                End Select
            End If
        Next
        Return String.Format(LINE_TEMPLATE, labelTextBuilder.ToString)
    End Function
End Class
End Namespace

' Produces plain label text by joining the token values in order and dropping style and type, so
' newline tokens remain line breaks.
Imports System.Text
Namespace Model.Belmebex
Public Class StringLabelStrategy
    Implements ILabelTextGenerationStrategy

    Public Function Generate(aTextTokens As List(Of ILabelToken)) As String Implements ILabelTextGenerationStrategy.Generate
        Dim labelTextBuilder As New StringBuilder
        aTextTokens.ForEach(Sub(token As ILabelToken) labelTextBuilder.Append(token.Value))
        Return labelTextBuilder.ToString
    End Function
End Class
End Namespace

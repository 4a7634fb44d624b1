' Strategy that turns a list of label tokens into one string.
Namespace Model.Belmebex

  Public Interface ILabelTextGenerationStrategy

    Function Generate(aTextTokens As List(Of ILabelToken)) As String

  End Interface

End Namespace

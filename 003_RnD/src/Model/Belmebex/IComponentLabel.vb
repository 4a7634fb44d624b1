' Contract for a label in one language built from tokens: strings or tokens are appended,
' optionally on a new line, then rendered as text, as HTML, or through an
' ILabelTextGenerationStrategy that receives the token list. The append and trim methods return
' IComponentLabel, so calls can be chained.
Imports RnD.Common

Namespace Model.Belmebex

  Public Interface IComponentLabel

    ReadOnly Property Language As String
    ReadOnly Property Tokens As List(Of ILabelToken)
    ReadOnly Property Text As String
    ReadOnly Property Html As String
    Function Append(aString As String) As IComponentLabel
    Function Append(aToken As ILabelToken) As IComponentLabel
    Function AppendRange(aTokens As List(Of ILabelToken)) As IComponentLabel
    Function AppendNewLine(aString As String) As IComponentLabel
    Function AppendNewLine(aToken As ILabelToken) As IComponentLabel
    Function AppendNewLine() As IComponentLabel

    Function TrimStart() As IComponentLabel
    Function TrimEnd() As IComponentLabel

    Overloads Function ToString(aGenerationStrategy As ILabelTextGenerationStrategy) As String
    Overloads Function ToString() As String
    Function ToHtml() As String

  End Interface

End Namespace

' Base label token: a text value with a style and a type tag, which strategies use to decide how
' to render it. Plain text uses the type "String".
Imports RnD.Common.Enums

Namespace Model.Belmebex
Public Class LabelToken
    Implements ILabelToken

    Public Property Value As String Implements ILabelToken.Value
    Public Property Style As TokenStyle Implements ILabelToken.Style
    Public Property Type As String Implements ILabelToken.Type

    ''' <summary>
    ''' Subclasses pass their own tag as aType. Calling this with only a value gives a plain
    ''' "String" token.
    ''' </summary>
    Public Sub New(aValue As String, Optional aStyle As TokenStyle = TokenStyle.Default, Optional aType As String = "String")
        Value = aValue
        Me.Style = aStyle
        Type = aType
    End Sub

    Public Sub New()
        Value = String.Empty
        Style = TokenStyle.Default
        Type = "String"
    End Sub

    Public Overrides Function ToString() As String
        ' Gives, for example, "milk [Allergen] Bold" for an allergen token.
        Return $"{Me.Value} [{Me.Type}] {Me.Style.ToString()}"
    End Function
End Class
End Namespace

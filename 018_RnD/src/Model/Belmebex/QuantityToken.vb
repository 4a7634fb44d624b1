' Label token tagged "Quantity" whose value is a string like any other token's, styled Default
' unless told otherwise.
Imports RnD.Common.Enums

Namespace Model.Belmebex
Public Class QuantityToken
    Inherits LabelToken

    Public Sub New()
        MyBase.New
        Type = "Quantity"
    End Sub

    Public Sub New(aValue As String, Optional aStyle As TokenStyle = TokenStyle.Default)
        MyBase.New(aValue, aStyle, "Quantity")
    End Sub
End Class
End Namespace

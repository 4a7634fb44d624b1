' Label token tagged "Cross Contaminant", with a space in the tag, and default style unless the
' caller passes another.
Imports RnD.Common.Enums

Namespace Model.Belmebex
Public Class CrossContaminantToken
    Inherits LabelToken

    Public Sub New()
        MyBase.New
        Type = "Cross Contaminant"
    End Sub

    Public Sub New(aValue As String, Optional aStyle As TokenStyle = TokenStyle.Default)
        MyBase.New(aValue, aStyle, "Cross Contaminant")
    End Sub
End Class
End Namespace

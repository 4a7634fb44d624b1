' Label token tagged "Group". The parameterless form keeps the empty value and default style set
' by the base constructor.
Imports RnD.Common.Enums

Namespace Model.Belmebex
Public Class GroupToken
    Inherits LabelToken
    Public Sub New()
        MyBase.New
        Type = "Group"
    End Sub
    Public Sub New(aValue As String, Optional aStyle As TokenStyle = TokenStyle.Default)
        MyBase.New(aValue, aStyle, "Group")

    End Sub
End Class
End Namespace

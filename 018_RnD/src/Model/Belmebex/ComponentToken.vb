' Label token tagged "Component", styled Default unless a style is given. The empty constructor
' also starts with an empty value.
Imports RnD.Common.Enums

Namespace Model.Belmebex
Public Class ComponentToken
    Inherits LabelToken

    Public Sub New()
        MyBase.New
        Type = "Component"
    End Sub

    Public Sub New(aValue As String, Optional aStyle As TokenStyle = TokenStyle.Default)
        MyBase.New(aValue, aStyle, "Component")
    End Sub
End Class
End Namespace

' Label token tagged "Allergen" whose value-only constructor defaults to bold, unlike its sibling
' token classes.
Imports RnD.Common.Enums

Namespace Model.Belmebex
Public Class AllergenToken
    Inherits LabelToken

    Public Sub New()
        MyBase.New
        Type = "Allergen"
    End Sub

    Public Sub New(aValue As String, Optional aStyle As TokenStyle = TokenStyle.Bold)
        MyBase.New(aValue, aStyle, "Allergen")
    End Sub
End Class
End Namespace

' Carries a culture's short description, limited to 20 characters by MaxLength, and whether it is
' selected.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Attributes

Namespace Model
    Public Class ApplicationCultureDTO

        <IgnoreCompare>
        <MaxLength(20)>
        Public Property ShortDescription As String

        Public Property IsSelected As Boolean
    End Class
End Namespace

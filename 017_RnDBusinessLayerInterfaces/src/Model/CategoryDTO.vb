' Adds a category code and its description to BaseDTO, with DataAnnotations length limits of 20
' and 255 characters.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces

Namespace Model
    Public Class CategoryDTO
        Inherits BaseDTO

        <MaxLength(20)>
        Public Property Category As String

        <MaxLength(255)>
        Public Property Description As String

    End Class
End Namespace

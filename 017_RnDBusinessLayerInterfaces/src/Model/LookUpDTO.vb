' A value-list DTO that adds a single LookUp string to ValueListBaseDTO.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Namespace Model
    Public Class LookUpDTO
        Inherits ValueListBaseDTO
        Public Property LookUp As String
    End Class
End Namespace

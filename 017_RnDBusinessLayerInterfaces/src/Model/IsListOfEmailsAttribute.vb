' Validation attribute that runs each string of a List(Of String) through the framework's
' EmailAddressAttribute and fails with one fixed message if any entry is rejected.
Imports System.ComponentModel.DataAnnotations

Namespace Model
Public Class IsListOfEmailsAttribute
    Inherits ValidationAttribute

    Private Const ErrorMsg As String = "Email list is not valid"

    Protected Overrides Function IsValid(value As Object, validationContext As ValidationContext) As ValidationResult
        Dim emailsList As List(Of String) = TryCast(value, List(Of String))
        If emailsList IsNot Nothing AndAlso emailsList.Any(Function(email) Not IsValidEmailAddress(email)) Then
            Return New ValidationResult(ErrorMsg)
        End If
        Return ValidationResult.Success
    End Function

    Private Shared Function IsValidEmailAddress(emailAddress As String) As Boolean
        Dim validator As EmailAddressAttribute = New EmailAddressAttribute()
        Return validator.IsValid(emailAddress)
    End Function

End Class
End Namespace

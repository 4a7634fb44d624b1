' Validation attribute limiting the text length of a value after rounding it to a whole number.
Imports System.ComponentModel.DataAnnotations

Namespace Validation.Attributes
	Public Class MaxRangeIntParserAttribute
		Inherits ValidationAttribute

		Private ReadOnly mMaxLength As Integer

		Public Sub New(aMaxLength As Integer)
			mMaxLength = aMaxLength
		End Sub

		Protected Overrides Function IsValid(aValue As Object, aValidationContext As ValidationContext) As ValidationResult
			' Nothing passes, and unparsable text makes Decimal.Parse throw.
			If (aValue Is Nothing) Then Return ValidationResult.Success
			' Math.Round on a decimal rounds halves to even, and the sign counts in the length.
			' For example, 2.5 gives "2" and -12.7 gives "-13", which is 3 characters.
			Dim roundedText As String = Math.Round(Decimal.Parse(aValue.ToString())).ToString()
			If roundedText.Length > mMaxLength Then
				Return New ValidationResult(ErrorMessage)
			End If

			Return ValidationResult.Success
		End Function
	End Class
End Namespace

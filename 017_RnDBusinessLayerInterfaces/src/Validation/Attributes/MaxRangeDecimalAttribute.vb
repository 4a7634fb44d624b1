' Validation attribute capping the digits of a decimal value. The integer part may have at most
' IntegerLength digits and the fraction at most FractionalLength digits. The value is parsed from
' its ToString text, so any value whose text parses as a decimal is checked.
Imports System.ComponentModel.DataAnnotations

Namespace Validation.Attributes
	Public Class MaxRangeDecimalAttribute
		Inherits ValidationAttribute

		Private ReadOnly mIntegerLength As Integer
		Private ReadOnly mFractionalLength As Integer

		Public Sub New(aIntegerLength As Integer, aFractionalLength As Integer)
			mIntegerLength = aIntegerLength
			mFractionalLength = aFractionalLength
		End Sub

		' If no decimal places are allowed
		Public Sub New(aIntegerLength As Integer)
			mIntegerLength = aIntegerLength
			mFractionalLength = 0
		End Sub

		Public ReadOnly Property IntegerLength As Integer
			Get
				Return mIntegerLength
			End Get
		End Property

		Public ReadOnly Property FractionalLength As Integer
			Get
				Return mFractionalLength
			End Get
		End Property

		Protected Overrides Function IsValid(aValue As Object, aValidationContext As ValidationContext) As ValidationResult
			' Nothing passes, leaving presence checks to Required.
			If (aValue Is Nothing) Then Return ValidationResult.Success
			' Text that does not parse as a decimal makes Decimal.Parse throw instead of returning
			' a failed result.
			Dim decimalValue As Decimal = Decimal.Parse(aValue.ToString())
			Dim integerPart As Decimal = Decimal.Truncate(decimalValue)
			' Floor, not Truncate, is used for the fraction, so negatives measure up from the
			' lower integer: -1.25 gives 0.75. The scale is kept, so 1.2500 gives 0.2500 and the
			' trailing zeros count.
			Dim fractionalPart As Decimal = decimalValue - Decimal.Floor(decimalValue)
			' Abs keeps the minus sign out of the count, so -123 counts 3 digits.
			If Math.Abs(integerPart).ToString().Length > mIntegerLength Then
				Return New ValidationResult(ErrorMessage)
			End If

			' The fraction text begins with "0" and a separator, hence the +2. With 4 allowed,
			' 0.1234 (6 characters) passes and 0.12345 (7 characters) fails.
			If fractionalPart <> 0 AndAlso fractionalPart.ToString().Length > mFractionalLength + 2 Then
				Return New ValidationResult(ErrorMessage)
			End If

			Return ValidationResult.Success
		End Function

	End Class

End Namespace

' Holds the outcome of validating one bill-of-material header property, together with that
' property's name and value, and turns them into a translated message for the user. The
' constructor hands the outcome to the base class, which keeps the valid flag and the validation
' message that GetErrorMessage later puts into the template.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Model

Namespace InfoFieldValidator
    Public Class BomHeaderValidationResult
        Inherits ValidationResult

        Protected Property ErrorMessageName As String

        Protected ReadOnly Property mValue As DecimalStringValuePair

        Protected ReadOnly Property mNameOfFailedProperty As String


        Public Sub New(ByVal aValidationResult As InfoFieldValidationResult, ByVal aNameOfFailedProperty As String, ByVal aValue As DecimalStringValuePair)
            MyBase.New(aValidationResult)
            mNameOfFailedProperty = aNameOfFailedProperty
            mValue = aValue
            Me.ErrorMessageName = "BomHeaderFieldNotValid"
        End Sub

        Public Overrides Function GetErrorMessage(ByVal aExceptionMessageProvider As ISessionObject, ByVal aInfoFieldDto As InfoFieldFullDTO) As String

            Dim lFormattedValue As String

            ' A decimal value is turned into text by concatenating it with an empty string;
            ' otherwise the string half of the pair is shown as it is.
            If mValue.IsDecimal Then
                lFormattedValue = "" & mValue.DecimalValue
            Else
                lFormattedValue = mValue.StringValue
            End If

            ' The translated template receives {0} short description, {1} display title, {2}
            ' failed property name, {3} formatted value and {4} validation message.
            Return String.Format(aExceptionMessageProvider.GetTranslatedException(Me.ErrorMessageName), aInfoFieldDto.ShortDescription, _
                                          aInfoFieldDto.DisplayTitle, mNameOfFailedProperty, lFormattedValue, mValidationMessage)
        End Function

    End Class
End Namespace

' Validates a single-valued info field by handing it to the business object's ValidateInfoField
' and wrapping the outcome together with the field's current value.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.InfoField
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Model

Namespace InfoFieldValidator
    Public Class SimpleInfoFieldValidator
        Inherits InfoFieldValidatorBase
        Implements IInfoFieldValidator

        Private mOldValue As String

        Public Sub New(aInfoField As InfoFieldFullDTO, aParent As IHasInfoCards, aInfoFieldBusinessObj As InfoField.InfoField)
            MyBase.New(aInfoField, aParent, aInfoFieldBusinessObj)
        End Sub

        <Log>
        Public Function Validate() As ValidationResult Implements IInfoFieldValidator.Validate
            ' The field is overwritten on every call, so it always holds the DTO value read just
            ' before this validation ran.
            mOldValue = mInfoFieldDTO.InfoFieldValue

            ' Unlike the list and grid validators, there is no pass shortcut here: valid or not,
            ' the result is always wrapped in SimpleInfoFieldValidationResult.
            Return New SimpleInfoFieldValidationResult(mInfoFieldBusinessObject.ValidateInfoField(mInfoFieldDTO.ID, mInfoFieldDTO.InfoFieldNodeNumber, mInfoFieldDTO.InfoCard, mInfoFieldDTO.InfoCardNodeNumber, mInfoFieldDTO.ValidationCF, mParentEntity), mOldValue)

        End Function

    End Class
End Namespace

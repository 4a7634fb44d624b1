' The two overloads differ only in the parent, which is a string or an IHasInfoCards object. Both
' take nullable info field and info card ids and node numbers plus a target string.
Imports RnD.Common.Model

Namespace InfoField

    ''' <summary>
    ''' Exposes the methods for info field validation logic
    ''' </summary>
    Public Interface IInfoField
        Function ValidateInfoField(aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?,
                                   aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?,
                                   aTargetCf As String, aParentDTO As String) As InfoFieldValidationResult

        Function ValidateInfoField(aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?,
                           aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?,
                           aTargetCf As String, aParentDTO As Model.Interfaces.IHasInfoCards) As InfoFieldValidationResult
    End Interface

End Namespace

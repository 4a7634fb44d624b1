' Picks the validator for an info field from its DisplayType: BillOfMaterial, PivotParameterGroup
' and ComponentList each get their own validator, and any other display type gets the simple one.
' Every validator is given the same three things: the field DTO, the parent entity and the
' business object.
Imports RnD.BusinessLayer.EF.InfoField
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Public Class InfoFieldValidatorFactory

    Public Function GetValidator(aInfoFieldBusinessObject As InfoField.InfoField, aInfoField As InfoFieldFullDTO, aParentEntity As IHasInfoCards) As InfoFieldValidator.IInfoFieldValidator
        Select Case aInfoField.DisplayType
            Case Global.RnD.Common.Enums.DisplayType.BillOfMaterial
                Return New InfoFieldValidator.BomInfoFieldValidator(aInfoField, aParentEntity, aInfoFieldBusinessObject)
            Case Global.RnD.Common.Enums.DisplayType.PivotParameterGroup
                Return New InfoFieldValidator.PPSGInfoFieldValidator(aInfoField, aParentEntity, aInfoFieldBusinessObject)
            Case Global.RnD.Common.Enums.DisplayType.ComponentList
                Return New RnD.BusinessLayer.EF.InfoFieldValidator.ComponentListInfoFieldValidator(aInfoField, aParentEntity, aInfoFieldBusinessObject)
            ' Any value not named above lands here, so the method never returns Nothing.
            Case Else
                Return New InfoFieldValidator.SimpleInfoFieldValidator(aInfoField, aParentEntity, aInfoFieldBusinessObject)
        End Select
    End Function
End Class

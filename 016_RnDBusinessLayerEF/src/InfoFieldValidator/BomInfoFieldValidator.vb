' Validates the bill of material attached to an info field DTO and stops at the first failure.
' Validate checks the header first and the items after it. Header and item properties are picked
' by reflection as the public instance properties that carry CustomValidationAttribute. Each
' picked value is sent to ValidateBomField or ValidateBomCell on the info field business object,
' along with the field's identifiers, ValidationCF and the parent entity. Item attributes go one
' by one through ValidateBomCell, and each failure is wrapped in a result type that can build a
' translated message later.
Imports RnD.BusinessLayer.EF.InfoField
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Validation
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common

Namespace InfoFieldValidator
    ''' <summary>
    ''' Validates a Bom-InfoField.
    ''' </summary>
    Public Class BomInfoFieldValidator
        Inherits InfoFieldValidatorBase
        Implements IInfoFieldValidator

        Public Sub New(ByVal aInfoField As InfoFieldFullDTO, ByVal aParent As Global.RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, ByVal aInfoFieldBusinessObj As InfoField.InfoField)
            MyBase.New(aInfoField, aParent, aInfoFieldBusinessObj)
        End Sub

        Public Function Validate() As ValidationResult Implements IInfoFieldValidator.Validate

            ' An info field without a bill of material has nothing to check, so it passes.
            If mInfoFieldDTO.BillOfMaterial Is Nothing Then
                Return New ValidationPassedValidationResult
            Else

                Dim lBomValidationResult = ValidateBomHeader(mInfoFieldDTO.BillOfMaterial)

                ' Items are looked at only when every header property passed, so a header error
                ' hides any item error.
                If Not lBomValidationResult.IsValid Then
                    Return lBomValidationResult
                Else
                    'Validate the Items
                    Return ValidateBomItems(mInfoFieldDTO.BillOfMaterial.BomItems)
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns the first failing result in list order; the property list is built once and
        ''' reused for every item.
        ''' </summary>
        Private Function ValidateBomItems(ByVal aBomItems As List(Of BillOfMaterialItemFullDTO)) As ValidationResult
            Dim lBomItemProperties = GetBomItemProperties()

            For Each lBomItem In aBomItems
                ' Only items whose IsNewEntity is False are validated; new items are skipped
                ' entirely.
                If Not lBomItem.IsNewEntity Then
                    Dim lPropertyValidationResult = ValidateBomItemProperties(lBomItemProperties, lBomItem)
                    If Not lPropertyValidationResult.IsValid Then
                        Return lPropertyValidationResult
                    End If

                    ' Properties are checked before attributes, so an item with both a bad
                    ' property and a bad attribute reports the property failure.
                    Dim lAttributeValidationResult = ValidateBomItemAttributes(lBomItem)
                    If Not lAttributeValidationResult.IsValid Then
                        Return lAttributeValidationResult
                    End If
                End If
            Next

            Return New ValidationPassedValidationResult
        End Function

        Private Function ValidateBomItemAttributes(ByVal aBomItem As BillOfMaterialItemFullDTO) As ValidationResult

            For Each lAttribute In aBomItem.Attributes

                ' Each attribute is addressed as a cell by item number and attribute ID, with no
                ' property name, and its value goes into the slot the property check uses for the
                ' string value.
                Dim lAttributeValidation As Global.RnD.Common.Model.InfoFieldValidationResult = mInfoFieldBusinessObject.ValidateBomCell( _
                                mInfoFieldDTO.ID, _
                                mInfoFieldDTO.InfoFieldNodeNumber, _
                                mInfoFieldDTO.InfoCard, _
                                mInfoFieldDTO.InfoCardNodeNumber, _
                                aBomItem.ItemNumber, _
                                Nothing, _
                                lAttribute.ID, _
                                mInfoFieldDTO.ValidationCF, _
                                mParentEntity, Nothing, Nothing, lAttribute.Value, Nothing)

                If Not lAttributeValidation.Valid Then
                    ' The failing result keeps the item and the attribute so that the message can
                    ' name them.
                    Return New BomItemAttributeValidationResult(lAttributeValidation, aBomItem, lAttribute)
                End If
            Next

            Return New ValidationPassedValidationResult
        End Function


        ''' <summary>
        ''' Reads each property's value as a decimal/string pair and validates it as a cell
        ''' addressed by item number and property name, with no attribute ID.
        ''' </summary>
        Private Function ValidateBomItemProperties(ByVal aBomItemProperties As IEnumerable(Of Reflection.PropertyInfo), ByVal aBomItem As BillOfMaterialItemFullDTO) As ValidationResult

            For Each lProperty In aBomItemProperties

                ' The properties come from BillOfMaterialItemHeaderDTO, but they are read off the
                ' BillOfMaterialItemFullDTO item passed in.
                Dim lBomItemPropertyValue As Global.RnD.Common.Model.DecimalStringValuePair = InfoFieldUtilities.GetPropertyValue(aBomItem, lProperty)

                Dim lBomItemValidation As Global.RnD.Common.Model.InfoFieldValidationResult = mInfoFieldBusinessObject.ValidateBomCell( _
                            mInfoFieldDTO.ID, _
                            mInfoFieldDTO.InfoFieldNodeNumber, _
                            mInfoFieldDTO.InfoCard, _
                            mInfoFieldDTO.InfoCardNodeNumber, _
                            aBomItem.ItemNumber, _
                            lProperty.Name, _
                            Nothing, _
                            mInfoFieldDTO.ValidationCF, _
                            mParentEntity, _
                            lBomItemPropertyValue.DecimalValue, Nothing, lBomItemPropertyValue.StringValue, Nothing)

                If Not lBomItemValidation.Valid Then
                    ' The failure carries the property name and the value that was read, so the
                    ' message can show both.
                    Return New BomItemPropertyValidationResult(lBomItemValidation, aBomItem, lProperty.Name, lBomItemPropertyValue)
                End If
            Next

            Return New ValidationPassedValidationResult
        End Function

        ''' <summary>
        ''' Goes through the attributed header properties in the order reflection returns them and
        ''' returns the first invalid result.
        ''' </summary>
        Private Function ValidateBomHeader(ByVal aBom As BillOfMaterialFullDTO) As ValidationResult

            Dim lHeaderProperties = GetBomHeaderProperties()

            For Each lHeaderProperty In lHeaderProperties
                Dim lHeaderValidation = ValidateBomHeaderProperty(lHeaderProperty, aBom)
                If Not lHeaderValidation.IsValid Then
                    Return lHeaderValidation
                End If
            Next
            Return New ValidationPassedValidationResult
        End Function

        Private Function ValidateBomHeaderProperty(ByVal aProperty As Reflection.PropertyInfo, ByVal aBom As BillOfMaterialFullDTO) As ValidationResult

            Dim lBomPropertyValue As Global.RnD.Common.Model.DecimalStringValuePair = InfoFieldUtilities.GetPropertyValue(aBom, aProperty)

            ' The outcome is always wrapped in a BomHeaderValidationResult, even when it passed,
            ' so callers must check IsValid and not the result type. Both halves of the value pair
            ' are passed to ValidateBomField.
            Return New BomHeaderValidationResult(mInfoFieldBusinessObject.ValidateBomField( _
                    mInfoFieldDTO.ID, _
                    mInfoFieldDTO.InfoFieldNodeNumber, _
                    mInfoFieldDTO.InfoCard, _
                    mInfoFieldDTO.InfoCardNodeNumber, _
                    aProperty.Name, _
                    mInfoFieldDTO.ValidationCF, _
                    mParentEntity, _
                    lBomPropertyValue.DecimalValue, Nothing, lBomPropertyValue.StringValue, Nothing), aProperty.Name, lBomPropertyValue)

        End Function

        ''' <summary>
        ''' Only properties marked with CustomValidationAttribute take part, and the match is on
        ''' that exact attribute type, so attributes derived from it are not picked up.
        ''' </summary>
        Private Shared Function GetBomItemProperties() As IEnumerable(Of Reflection.PropertyInfo)

            Return GetType(BillOfMaterialItemHeaderDTO). _
                    GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public). _
                        Where(Function(x) x.CustomAttributes.Any(Function(y) y.AttributeType = GetType(CustomValidationAttribute)))
        End Function

        ''' <summary>
        ''' Same reflection filter, applied to BillOfMaterialHeaderDTO; nothing is cached, so the
        ''' lookup runs again on every Validate call.
        ''' </summary>
        Private Shared Function GetBomHeaderProperties() As IEnumerable(Of Reflection.PropertyInfo)
            Return GetType(BillOfMaterialHeaderDTO). _
                    GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public). _
                        Where(Function(x) x.CustomAttributes.Any(Function(y) y.AttributeType = GetType(CustomValidationAttribute)))
        End Function

    End Class
End Namespace

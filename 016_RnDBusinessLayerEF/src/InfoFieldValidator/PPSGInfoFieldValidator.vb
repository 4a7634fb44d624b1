' Checks every spec set in an info field's parameter spec set grid, one cell at a time, through
' the business object's ValidatePPSGCell. Validate passes when the grid is absent. Otherwise it
' copies the grid's spec sets into a list and picks the CustomValidation-marked properties of
' ParameterPPSGFullDTO once. It then checks each spec set's properties first and its attributes
' second. The first invalid cell ends validation with a result naming the spec set's
' ShortDescription and the failing property or attribute. A pass comes back only after every cell
' has passed.
Imports System.Reflection
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.InfoField
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Model

Namespace InfoFieldValidator
    Public Class PPSGInfoFieldValidator
        Inherits InfoFieldValidatorBase
        Implements IInfoFieldValidator

        Public Sub New(aInfoFieldDTO As InfoFieldFullDTO, aParent As IHasInfoCards, aInfoFieldBusinessObj As InfoField.InfoField)
            MyBase.New(aInfoFieldDTO, aParent, aInfoFieldBusinessObj)
        End Sub

        <Log>
        Public Function Validate() As ValidationResult Implements IInfoFieldValidator.Validate
            ' A missing grid counts as valid; a grid whose SpecSet holds no entries also passes,
            ' because the loop never runs.
            If mInfoFieldDTO.ParameterSpecSetGrid Is Nothing Then
                Return New ValidationPassedValidationResult()
            Else
                ' ToList copies the spec sets into a List, which is the type ValidateSpecSets
                ' requires.
                Return ValidateSpecSets(mInfoFieldDTO.ParameterSpecSetGrid.SpecSet.ToList)
            End If
        End Function

        <Log>
        Private Function ValidateSpecSets(aSpecSets As List(Of ParameterPPSGFullDTO)) As ValidationResult
            ' The property set depends only on the DTO type, so it is fetched once; the Where
            ' filter behind it is reapplied each time the loop enumerates it.
            Dim lProperties As IEnumerable(Of PropertyInfo) = GetSpecSetProperties()

            For Each lSpecSet In aSpecSets
                ' Property cells are checked before attribute cells, so an invalid property hides
                ' any attribute failure in the same spec set.
                Dim lValidationResult As ValidationResult = ValidateSpecSetProperties(lProperties, lSpecSet)
                If Not lValidationResult.IsValid Then
                    Return lValidationResult
                End If
                lValidationResult = ValidateSpecSetAttributes(lSpecSet)
                If Not lValidationResult.IsValid Then
                    Return lValidationResult
                End If
            Next

            Return New ValidationPassedValidationResult()
        End Function


        <Log>
        Private Function ValidateSpecSetProperties(aProperties As IEnumerable(Of PropertyInfo), aSpecSet As ParameterPPSGFullDTO) As ValidationResult
            For Each lProperty In aProperties
                Dim lNewValue As DecimalStringValuePair = InfoFieldUtilities.GetPropertyValue(aSpecSet, lProperty)
                ' The row is identified by the spec set's Sequence and the column by the property
                ' name; the decimal and string halves of the value fill their own slots, and the
                ' attribute-ID slot stays Nothing.
                Dim lValidationResult As InfoFieldValidationResult = mInfoFieldBusinessObject.ValidatePPSGCell(mInfoFieldDTO.ID, mInfoFieldDTO.InfoFieldNodeNumber, mInfoFieldDTO.InfoCard, mInfoFieldDTO.InfoCardNodeNumber, aSpecSet.Sequence, lProperty.Name, Nothing, mInfoFieldDTO.ValidationCF, mParentEntity, lNewValue.DecimalValue, Nothing, lNewValue.StringValue, Nothing)
                If Not lValidationResult.Valid Then
                    ' The failure carries the validation result, the spec set's ShortDescription,
                    ' the property name and the rejected value pair.
                    Return New SpecSetCellValidationResult(lValidationResult, aSpecSet.ShortDescription, lProperty.Name, lNewValue)
                End If
            Next
            Return New ValidationPassedValidationResult()
        End Function

        <Log>
        Private Function ValidateSpecSetAttributes(aSpecSet As ParameterPPSGFullDTO) As ValidationResult
            For Each lAttribute As AttributeDTO In aSpecSet.Attributes
                ' Attribute cells swap the property name for the attribute ID and send only the
                ' attribute's Value, as a string.
                Dim lValidationResult As InfoFieldValidationResult = mInfoFieldBusinessObject.ValidatePPSGCell(mInfoFieldDTO.ID, mInfoFieldDTO.InfoFieldNodeNumber, mInfoFieldDTO.InfoCard, mInfoFieldDTO.InfoCardNodeNumber, aSpecSet.Sequence, Nothing, lAttribute.ID, mInfoFieldDTO.ValidationCF, mParentEntity, Nothing, Nothing, lAttribute.Value, Nothing)
                If Not lValidationResult.Valid Then
                    Return New SpecSetAttributeCellValidationResult(lValidationResult, aSpecSet.ShortDescription, lAttribute)
                End If
            Next
            Return New ValidationPassedValidationResult()
        End Function


        <Log>
        Private Shared Function GetSpecSetProperties() As IEnumerable(Of PropertyInfo)
            'Note: Some properties should not be validated (e.g. Sequence or UUID). For now we only validate properties that have the CustomValidation attribute.
            Dim lProperties As PropertyInfo() = GetType(ParameterPPSGFullDTO).GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            ' Only public instance properties whose attribute type is exactly
            ' CustomValidationAttribute pass this filter; subclasses of that attribute do not
            ' match.
            Return lProperties.Where(Function(x) x.CustomAttributes.Any(Function(y) y.AttributeType = GetType(CustomValidationAttribute)))
        End Function
    End Class
End Namespace

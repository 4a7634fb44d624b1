' Checks every component in an info field's component list, one cell at a time, through the
' business object's ValidateSpecificationComponentCell. Validate passes straight away when there
' is no component list. Otherwise ValidateComponents picks the CustomValidation-marked properties
' of ComponentFullDTO once, then checks each component's properties first and its attributes
' second. The first failing cell stops all further checks and comes back as a result naming the
' component and the failing property or attribute. A pass result is returned only when every cell
' of every component is valid.
Imports System.Reflection
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Model
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.EF.InfoField
Imports PostSharp.Patterns.Diagnostics

Namespace InfoFieldValidator
    Public Class ComponentListInfoFieldValidator
        Inherits InfoFieldValidatorBase
        Implements IInfoFieldValidator

        Public Sub New(aInfoFieldDTO As InfoFieldFullDTO, aParent As IHasInfoCards, aInfoFieldBusinessObj As InfoField.InfoField)
            MyBase.New(aInfoFieldDTO, aParent, aInfoFieldBusinessObj)
        End Sub

        <Log>
        Public Function Validate() As ValidationResult Implements IInfoFieldValidator.Validate
            ' A field with no component list counts as valid; a list with zero components also
            ' passes, because the loop below never runs.
            If mInfoFieldDTO.ComponentList Is Nothing Then
                Return New ValidationPassedValidationResult()
            Else
                Return ValidateComponents(mInfoFieldDTO.ComponentList.Components)
            End If
        End Function

        <Log>
        Private Function ValidateComponents(aComponents As List(Of ComponentFullDTO)) As ValidationResult
            ' The reflected property array is built once for all components; the Where filter over
            ' it is lazy and is applied again each time it is enumerated.
            Dim lProperties As IEnumerable(Of PropertyInfo) = GetComponentProperties()

            For Each lComponent In aComponents
                ' Properties are checked before attributes, so when a component fails on a
                ' property its attributes are never checked.
                Dim lValidationResult As ValidationResult = ValidateComponentProperties(lProperties, lComponent)
                If Not lValidationResult.IsValid Then
                    Return lValidationResult
                End If
                lValidationResult = ValidateComponentAttributes(lComponent)
                If Not lValidationResult.IsValid Then
                    Return lValidationResult
                End If
            Next

            Return New ValidationPassedValidationResult()
        End Function

        <Log>
        Private Function ValidateComponentProperties(aProperties As IEnumerable(Of PropertyInfo), aComponent As ComponentFullDTO) As ValidationResult
            For Each lProperty In aProperties
                ' The value is split into a decimal part and a string part, and both go into their
                ' own slots of the cell check below.
                Dim lNewValue As DecimalStringValuePair = InfoFieldUtilities.GetPropertyValue(aComponent, lProperty)
                ' The cell is addressed by the component's Identifier and the property name, with
                ' the attribute-ID slot left Nothing; the field's ID, node numbers, info card,
                ' ValidationCF and the parent entity give the context.
                Dim lValidationResult As InfoFieldValidationResult = mInfoFieldBusinessObject.ValidateSpecificationComponentCell(mInfoFieldDTO.ID, mInfoFieldDTO.InfoFieldNodeNumber, mInfoFieldDTO.InfoCard, mInfoFieldDTO.InfoCardNodeNumber, aComponent.Identifier, lProperty.Name, Nothing, mInfoFieldDTO.ValidationCF, mParentEntity, lNewValue.DecimalValue, Nothing, lNewValue.StringValue, Nothing)
                If Not lValidationResult.Valid Then
                    ' The failure carries the original validation result together with the
                    ' component's ShortDescription, the property name and the value that was
                    ' rejected.
                    Return New ComponentPropertyValidationResult(lValidationResult, aComponent.ShortDescription, lProperty.Name, lNewValue)
                End If
            Next
            Return New ValidationPassedValidationResult()
        End Function

        <Log>
        Private Function ValidateComponentAttributes(aComponent As ComponentFullDTO) As ValidationResult
            For Each lAttribute As AttributeDTO In aComponent.Attributes
                ' An attribute cell is addressed by attribute ID instead of property name, and
                ' only its Value goes in, in the string slot, with no decimal value.
                Dim lValidationResult As InfoFieldValidationResult = mInfoFieldBusinessObject.ValidateSpecificationComponentCell(mInfoFieldDTO.ID, mInfoFieldDTO.InfoFieldNodeNumber, mInfoFieldDTO.InfoCard, mInfoFieldDTO.InfoCardNodeNumber, aComponent.Identifier, Nothing, lAttribute.ID, mInfoFieldDTO.ValidationCF, mParentEntity, Nothing, Nothing, lAttribute.Value, Nothing)
                If Not lValidationResult.Valid Then
                    Return New ComponentAttributeValidationResult(lValidationResult, aComponent.ShortDescription, lAttribute)
                End If
            Next
            Return New ValidationPassedValidationResult()
        End Function

        <Log>
        Private Shared Function GetComponentProperties() As IEnumerable(Of PropertyInfo)
            'Note: Some properties should not be validated (e.g. Identifier or UUID). For now we only validate properties that have the CustomValidation attribute.
            Dim lProperties As PropertyInfo() = GetType(ComponentFullDTO).GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            ' Attributes are matched by exact type, so a property marked only with a subclass of
            ' CustomValidationAttribute is left out; CustomAttributes reads attribute metadata
            ' without creating attribute instances.
            Return lProperties.Where(Function(x) x.CustomAttributes.Any(Function(y) y.AttributeType = GetType(CustomValidationAttribute)))
        End Function
    End Class
End Namespace

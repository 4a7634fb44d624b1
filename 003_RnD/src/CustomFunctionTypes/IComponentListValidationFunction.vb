Namespace CustomFunctionTypes
  Public Interface IComponentListValidationFunction
    Inherits RnD.Common.CustomFunctions.IBaseCustomFunction

    ''' <summary>
    ''' Each validator receives the new and old value, the property name, the component, the info
    ''' field and the info card. Numeric values are nullable decimals.
    ''' </summary>
    Function ValidateNumericCell(aNewValue As Decimal?, aOldValue As Decimal?, aPropertyName As String, aSpecificationComponent As Model.ISpecificationComponent, aInfoField As Model.IInfoField, aInfoCard As Model.IInfoCard) As Common.Model.ValidationResult

    Function ValidateStringCell(aNewValue As String, aOldValue As String, aPropertyName As String, aSpecificationComponent As Model.ISpecificationComponent, aInfoField As Model.IInfoField, aInfoCard As Model.IInfoCard) As Common.Model.ValidationResult
    ''' <summary>
    ''' Boolean cells use NullableBool rather than Boolean. The string and attribute validators take
    ''' plain strings.
    ''' </summary>
    Function ValidateBooleanCell(aNewValue As Common.Enums.NullableBool, aOldValue As Common.Enums.NullableBool, aPropertyName As String, aSpecificationComponent As Model.ISpecificationComponent, aInfoField As Model.IInfoField, aInfoCard As Model.IInfoCard) As Common.Model.ValidationResult

    ''' <summary>
    ''' Validates an attribute
    ''' </summary>
    ''' <param name="aNewValue">The new value of the attribute</param>
    ''' <param name="aOldValue">The old value of the attribute</param>
    ''' <param name="aAttribute">The attribute</param>
    ''' <param name="aSpecificationComponent">The specification component</param>
    ''' <param name="aInfoField">The info field in which the attribute will be saved</param>
    ''' <param name="aInfoCard">The info card in which the attribute will be saved</param>
    ''' <returns>
    ''' * The errormessage if validation failed
    ''' * Nothing if validation succeeded
    ''' </returns>
    ''' <remarks></remarks>
    Function ValidateAttribute(aNewValue As String, aOldValue As String, aAttribute As Model.IAttribute, aSpecificationComponent As Model.ISpecificationComponent, aInfoField As Model.IInfoField, aInfoCard As Model.IInfoCard) As Common.Model.ValidationResult

  End Interface
End Namespace

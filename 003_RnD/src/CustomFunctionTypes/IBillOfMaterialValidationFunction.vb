Namespace CustomFunctionTypes
  Public Interface IBillOfMaterialValidationFunction
    Inherits RnD.Common.CustomFunctions.IBaseCustomFunction

    ''' <summary>
    ''' The item validators name the item parameter sBomItem, but ValidateAttribute names it
    ''' aSpecificationBomItem. Calls that use named arguments must use the right name for each
    ''' method.
    ''' </summary>
    Function ValidateNumericCell(aNewValue As Decimal?, aOldValue As Decimal?, aPropertyName As String, sBomItem As Model.Belmebex.ISpecificationBomItem, aInfoField As Model.IInfoField, aInfoCard As Model.IInfoCard) As Common.Model.ValidationResult

    Function ValidateStringCell(aNewValue As String, aOldValue As String, aPropertyName As String, sBomItem As Model.Belmebex.ISpecificationBomItem, aInfoField As Model.IInfoField, aInfoCard As Model.IInfoCard) As Common.Model.ValidationResult
    Function ValidateBooleanCell(aNewValue As Common.Enums.NullableBool, aOldValue As Common.Enums.NullableBool, aPropertyName As String, sBomItem As Model.Belmebex.ISpecificationBomItem, aInfoField As Model.IInfoField, aInfoCard As Model.IInfoCard) As Common.Model.ValidationResult

    ''' <summary>
    ''' Validates an attribute
    ''' </summary>
    ''' <param name="aNewValue">The new value of the attribute</param>
    ''' <param name="aOldValue">The old value of the attribute</param>
    ''' <param name="aAttribute">The attribute</param>
    ''' <param name="aSpecificationBomItem">The specification bom item</param>
    ''' <param name="aInfoField">The info field in which the attribute will be saved</param>
    ''' <param name="aInfoCard">The info card in which the attribute will be saved</param>
    ''' <returns>
    ''' * The errormessage if validation failed
    ''' * Nothing if validation succeeded
    ''' </returns>
    ''' <remarks></remarks>
    Function ValidateAttribute(aNewValue As String, aOldValue As String, aAttribute As Model.IAttribute, aSpecificationBomItem As Model.Belmebex.ISpecificationBomItem, aInfoField As Model.IInfoField, aInfoCard As Model.IInfoCard) As Common.Model.ValidationResult

    ''' <summary>
    ''' The header has only string and numeric validators, with no boolean or attribute variant.
    ''' Header validators receive the BOM header instead of an item.
    ''' </summary>
    Function ValidateStringHeaderField(aNewValue As String, aOldValue As String, aPropertyName As String, aSpecificationBomHeader As Model.Belmebex.ISpecificationBomHeader, aInfoField As Model.IInfoField, aInfoCard As Model.IInfoCard) As Common.Model.ValidationResult

    Function ValidateNumericHeaderField(aNewValue As Decimal?, aOldValue As Decimal?, aPropertyName As String, aSpecificationBomHeader As Model.Belmebex.ISpecificationBomHeader, aInfoField As Model.IInfoField, aInfoCard As Model.IInfoCard) As Common.Model.ValidationResult


  End Interface

End Namespace

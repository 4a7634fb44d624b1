' Editable BOM line: sequence, ID, quantity limits and attributes are read-only, while quantity,
' units, conversion, scrap and flags are settable. The SetValue overloads set a property named by
' string, with a NullableBool overload for three-state values such as MakeUp.
Imports RnD.Common

Namespace Model.Belmebex

  Public Interface ISpecificationBomItem
    Inherits IStandardCustomizationObject

    ReadOnly Property Sequence As Decimal
    ReadOnly Property BomItemId As Decimal?
    ReadOnly Property MinimumQuantity As Decimal?
    ReadOnly Property MaximumQuantity As Decimal?
    ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
    Property Alternative As Decimal?
    Property BomUsage As Decimal?
    Property ConversionQuantity As Decimal?
    Property Quantity As Decimal?
    Property FixedQuantity As Boolean
    Property Unit As String
    Property ConversionFactor As Decimal?
    Property ToUnit As String
    ''' <summary>
    ''' Boolean here, whereas the header's CalculationFlag is a String.
    ''' </summary>
    Property CalculationFlag As Boolean

    Property MaterialValue As String
    Property ComponentMaterialValue As String
    Property ComponentDescription As String
    Property ComponentLocationShortDescription As String
    Property ComponentScrap As Decimal?

    Property BulkMaterial As Boolean

    Property MakeUp As NullableBool

    Property IssueLocation As String

    Property RelevencyToCosting As Boolean
    ''' <summary>
    ''' Yield is a non-nullable Decimal, so an unset value reads as zero.
    ''' </summary>
    Property Yield As Decimal
    Sub SetValue(aNumericValue As Decimal?, aStringValue As String, aProperty As String)
    Sub SetValue(aBoolValue As Boolean, aProperty As String)
    Sub SetValue(aBoolValue As NullableBool, aProperty As String)

  End Interface

End Namespace

' Editable BOM header: descriptive fields and the planned effective date are read-only, while
' location, quantities, units and conversion values are settable. The SetValue overloads write to
' a property named by string, so a misspelt name is not caught at compile time.
Namespace Model.Belmebex

  Public Interface ISpecificationBomHeader

    ReadOnly Property MaterialValue As String
    ReadOnly Property LocationDescription As String
    ReadOnly Property PlannedEffectiveDate As DateTimeOffset?
    ReadOnly Property EnableEditing As Boolean
    ReadOnly Property GridHeight As Decimal
    ReadOnly Property BomUsageDescription As String

    Property Location As Decimal?
    Property Alternative As Decimal?
    Property BomUsage As Decimal?
    Property Description As String
    Property MinQuantity As Decimal?
    Property MaxQuantity As Decimal?
    Property BaseQuantity As Decimal?
    Property Unit As String
    Property ConversionQuantity As Decimal?
    Property ConversionFactor As Decimal?
    Property CalculationFlag As String
    Property ToUnit As String

    Sub SetValue(aNumericValue As Decimal?, aStringValue As String, aProperty As String)
    Sub SetValue(aBoolValue As Boolean, aProperty As String)
    Sub SetValue(aDateTimeValue As DateTimeOffset?, aProperty As String)

  End Interface

End Namespace

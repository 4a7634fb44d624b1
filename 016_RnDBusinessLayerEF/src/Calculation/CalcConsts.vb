' Collects, in nested classes, the string names that the calculation code uses as property keys:
' the fields of a parameter spec set, the properties of formulation materials, parameters, prices
' and calculated parameters, value accessors, and BoM header and item quantities. Each constant's
' value equals its own name. The same text can appear in several groups (Quantity, Unit,
' ConversionFactor), so only the context of the lookup tells which object it addresses.
Namespace Calculation
Public Class CalcConsts
    ''' <summary>
    ''' These values match the cases in CalculatedParameterSpecCellEvaluator.SetProperty, which
    ''' picks the spec set field to write from the property name. A name outside this list writes
    ''' nothing there.
    ''' </summary>
    Public Class ParamaterSpec
        Public Const Target = "Target"
        Public Const HighLimit = "HighLimit"
        Public Const LowLimit = "LowLimit"
        Public Const HighSpec = "HighSpec"
        Public Const LowSpec = "LowSpec"
        Public Const HighDeviation = "HighDeviation"
        Public Const LowDeviation = "LowDeviation"
        ''' <summary>
        ''' ValueS is the one spec field held only as text; it is also the single name that
        ''' ParameterSpecEvaluator routes to a string evaluator.
        ''' </summary>
        Public Const ValueS = "ValueS"
    End Class

    Public Class FormulationMaterial
        Public Const Material = "Material"
        Public Const Quantity = "Quantity"
        Public Const RescaledQuantity = "RescaledQuantity"
        Public Const RelativeQuantity = "RelativeQuantity"
        Public Const RolledupQuantity = "RolledupQuantity"
        Public Const Unit = "Unit"
        Public Const Specification = "Specification"
        Public Const SpecificationVersion = "SpecificationVersion"
        Public Const SpecificationStatus = "SpecificationStatus"
        Public Const MaterialValue = "MaterialValue"
        Public Const Description = "Description"
        Public Const Parameters = "Parameters"
        Public Const CalculatedParameters = "CalculatedParameters"
        Public Const Attributes = "Attributes"
        Public Const Prices = "Prices"
        Public Const BoMAttributes = "BoMAttributes"
    End Class

    Public Class FormulationAttribute
        Public Const Value = "Value"
    End Class

    Public Class FormulationParameter
        Public Const ShortDescription = "ShortDescription"
        Public Const Unit = "Unit"
        Public Const Format = "Format"
        Public Const Quantity = "Quantity"
        Public Const ResolvedQuantity = "ResolvedQuantity"
        Public Const ContributedQuantity = "ContributedQuantity"
        Public Const RolledupQuantity = "RolledupQuantity"
    End Class

    Public Class FormulationPrice
        Public Const Price = "Price"
        Public Const ContributedPrice = "ContributedPrice"
    End Class

    Public Class FormulationCalculatedParameter
        ''' <summary>
        ''' All is the only name in this group that is not a property of a single calculated
        ''' parameter.
        ''' </summary>
        Public Const All = "All"
        Public Const ShortDescription = "ShortDescription"
        Public Const Unit = "Unit"
        Public Const Format = "Format"
        Public Const Quantity = "Quantity"
        Public Const ContributedQuantity = "ContributedQuantity"
        Public Const StringValue = "StringValue"
    End Class

    ''' <summary>
    ''' FloatValue and StringValue are the sub-property names that
    ''' CalculatedParameterSpecCellEvaluator requests from its wrapped evaluator to read a resolved
    ''' result as a number or as text.
    ''' </summary>
    Public Class Values
        Public Const StringValue = "StringValue"
        Public Const FloatValue = "FloatValue"
        Public Const RawValue = "RawValue"
    End Class

    Public Class BomProperties
        Public Const Columns = "Columns"
        Public Const Header = "Header"
    End Class

    ''' <summary>
    ''' Item and header groups share MinimumQuantity, MaximumQuantity and ConversionFactor with
    ''' identical text, so the two groups can be used interchangeably for those keys.
    ''' </summary>
    Public Class BomItemProperties
        Public Const Quantity = "Quantity"
        Public Const MaximumQuantity = "MaximumQuantity"
        Public Const MinimumQuantity = "MinimumQuantity"
        Public Const ConversionFactor = "ConversionFactor"
    End Class

    Public Class BomHeaderProperties
        Public Const MinimumQuantity = "MinimumQuantity"
        Public Const MaximumQuantity = "MaximumQuantity"
        Public Const BaseQuantity = "BaseQuantity"
        Public Const ConversionFactor = "ConversionFactor"
    End Class
End Class
End Namespace

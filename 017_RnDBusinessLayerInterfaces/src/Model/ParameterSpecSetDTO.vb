' Describes one parameter row of a spec set: identity and definition keys, node and order numbers,
' length-limited text, and numeric limits, specs, deviations and target, plus string and warning
' counterparts. ParameterPPSGFullDTO adds static and dynamic attribute lists. Its specification
' and request subclasses add the owning key, matching the grid classes that hold these rows in
' SpecSet. ParameterDynamicAttributeHeaderDTO stands apart with only nullable keys.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports DataAnnotations = System.ComponentModel.DataAnnotations

Namespace Model

    Public Class ParameterSpecSetDTO
        Inherits BaseDTO

        ''' <summary>
        ''' ID is nullable, so a row not yet stored can carry Nothing. IsNewEntity is a separate
        ''' flag and is not derived from ID.
        ''' </summary>
        Public Property ID As Decimal?
        Public Property Sequence As Decimal

        Public Property ParameterDefinition As Decimal?
        Public Property ParameterDefinitionVersion As Decimal?
        Public Property InfoCard As Decimal
        <IgnoreCompare>
        Public Property InfoCardNode As Decimal
        <IgnoreCompare>
        Public Property InfoFieldNode As Decimal
        <IgnoreCompare>
        Public Property OrderNumber As Decimal
        ''' <summary>
        ''' DataAnnotations MaxLength takes effect only when a validator evaluates the attributes.
        ''' The property itself accepts longer strings.
        ''' </summary>
        <DataAnnotations.MaxLength(20)>
        Public Property ShortDescription As String
        Public Property Description As String
        <DataAnnotations.MaxLength(80)>
        <CustomValidation>
        Public Property Unit As String
        <DataAnnotations.MaxLength(40)>
        Public Property Format As String
        Public Property FrequencyType As FrequencyType

        <CustomValidation>
        Public Property ValueS As String
        ''' <summary>
        ''' Limits are Double?, so an unset limit is Nothing rather than zero. Each has a String
        ''' counterpart below that is kept separately, and nothing here keeps the two in step.
        ''' </summary>
        <CustomValidation>
        Public Property LowLimit As Double?
        <CustomValidation>
        Public Property HighLimit As Double?
        <CustomValidation>
        Public Property LowSpec As Double?
        <CustomValidation>
        Public Property HighSpec As Double?
        <CustomValidation>
        Public Property LowDeviation As Double?
        <CustomValidation>
        Public Property HighDeviation As Double?
        <CustomValidation>
        Public Property Target As Double?
        ''' <summary>
        ''' The relative deviations default to the text "0", so a fresh instance already has values.
        ''' The other string fields start as Nothing.
        ''' </summary>
        Public Property RelativeLowDeviation As String = "0"
        Public Property RelativeHighDeviation As String = "0"
        Public Property WarningLimit As String
        Public Property WarningSpec As String
        Public Property WarningTarget As String
        Public Property StringLowLimit As String
        Public Property StringHighLimit As String
        Public Property StringLowSpec As String
        Public Property StringHighSpec As String
        Public Property StringLowDeviation As String
        Public Property StringHighDeviation As String
        Public Property StringTarget As String

        ''' <summary>
        ''' Defaults to False, so code creating a new row must set it explicitly.
        ''' </summary>
        Public Property IsNewEntity As Boolean = False

    End Class

    Public Class ParameterPPSGSpecificationDTO
            :   Inherits ParameterPPSGFullDTO

        Public Property SP As Decimal
        Public Property SP_VERSION As Decimal

    End Class

    Public Class ParameterPPSGRequestDTO
            :   Inherits ParameterPPSGFullDTO

        Public Property RQ As Decimal

    End Class

    Public Class ParameterPPSGFullDTO
            :   Inherits ParameterSpecSetDTO

        Implements IHasAttributes

        ''' <summary>
        ''' Attributes satisfies IHasAttributes, but DynamicAttributes does not, so code working
        ''' through the interface sees only the first list.
        ''' </summary>
        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

        Public Property DynamicAttributes As IEnumerable(Of DynamicAttributeDTO)
    End Class

    Public Class ParameterDynamicAttributeHeaderDTO

        Public Property ID As Nullable(Of Decimal)
        Public Property Sequence As Nullable(Of Decimal)
        Public Property AttributeId As Nullable(Of Decimal)

    End Class


End Namespace

' Data carriers for bill-of-material items, with DataAnnotations length limits plus project
' attributes for decimal ranges, comparison and custom validation. BillOfMaterialItemHeaderDTO
' extends the base item with location, info card and info field references and notes, and pins its
' object type. EmptyBomItemResultDTO wraps the outcome of producing a full item: either the item
' itself, or a name and an error message, depending on which constructor is called.
' CalculationFormulaDTO pairs an identifier with formula text.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports MaxLength = System.ComponentModel.DataAnnotations.MaxLengthAttribute
Imports RnD.BusinessLayer.Interfaces.Validation
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports YAXLib

Namespace Model
    Public Class BillOfMaterialItem
        Inherits BaseDTO

        <IgnoreCompare>
        <MaxRangeDecimal(12)>
        Public Property SP As Decimal?
        <MaxLength(20)>
        <CustomValidation>
        Public Property MaterialValue As String
        <IgnoreCompare>
        <MaxRangeDecimal(12)>
        Public Property SP_Version As Decimal?
        <MaxRangeDecimal(2)>
        <CustomValidation>
        Public Property Alternative As Decimal?
        <MaxRangeDecimal(2)>
        <CustomValidation>
        Public Property BomUsage As Decimal?
        ''' <summary>
        ''' Non-nullable, unlike most numeric fields here, so an unset ItemNumber reads as 0 rather
        ''' than Nothing; the same holds for ComponentSp, ComponentLocation, ComponentUniqueId,
        ''' AlternativePriority and Yield.
        ''' </summary>
        <MaxRangeDecimal(4)>
        Public Property ItemNumber As Decimal
        Public Property ComponentSp As Decimal
        <MaxLength(20)>
        <CustomValidation>
        Public Property ComponentMaterialValue As String
        <MaxRangeDecimal(8)>
        Public Property ComponentSpVersion As Decimal?
        <MaxRangeDecimal(12)>
        Public Property ComponentLocation As Decimal
        <CustomValidation>
        Public Property ComponentLocationShortDescription As String
        <CustomValidation>
        Public Property ComponentDescription As String
        Public Property ComponentUniqueId As Decimal
        <MaxRangeDecimal(16, 6)>
        <CustomValidation>
        Public Property Quantity As Decimal?
        ''' <summary>
        ''' These string forms sit beside the decimal Quantity, ConversionQuantity, MinimumQuantity,
        ''' MaximumQuantity and ComponentScrap, but nothing in this class keeps them in step with
        ''' those values.
        ''' </summary>
        Public Property StringQuantity As String
        Public Property StringConversionQuantity As String
        Public Property StringMinimumQuantity As String
        Public Property StringMaximumQuantity As String
        Public Property StringComponentScrap As String
        <MaxLength(40)>
        <IgnoreCompare>
        Public Property Format As String
        <MaxLength(80)>
        <CustomValidation>
        Public Property Unit As String
        Public Property EnableUnitEditing As Boolean
        <MaxRangeDecimal(38, 6)>
        <CustomValidation>
        Public Property ConversionFactor As Decimal?
        <MaxLength(80)>
        <CustomValidation>
        Public Property ToUnit As String
        <MaxRangeDecimal(5, 2)>
        Public Property AssemblyScrap As Decimal?
        <MaxRangeDecimal(5, 2)>
        <CustomValidation>
        Public Property ComponentScrap As Decimal?
        <MaxRangeDecimal(3)>
        Public Property LeadTimeOffset As Decimal?
        <MaxLength(1)>
        Public Property ItemCategory As String
        <MaxLength(4)>
        <CustomValidation>
        Public Property IssueLocation As String
        ''' <summary>
        ''' Starts as Undefined, so a new item carries a third state instead of false; MakeUp below
        ''' has no initializer and starts at the enum's zero value.
        ''' </summary>
        <CustomValidation>
        Public Property CalculationFlag As NullableBool = NullableBool.Undefined
        <MaxLength(5)>
        Public Property BomItemType As String
        <MaxRangeDecimal(6)>
        Public Property OperationalStep As Decimal?
        <MaxRangeDecimal(16, 6)>
        <CustomValidation>
        Public Property MinimumQuantity As Decimal?
        <MaxRangeDecimal(16, 6)>
        <CustomValidation>
        Public Property MaximumQuantity As Decimal?
        <MaxLength(8)>
        Public Property Code As String
        <MaxLength(60)>
        Public Property AlternativeGroup As String
        <MaxRangeDecimal(2)>
        Public Property AlternativePriority As Decimal
        <CustomValidation>
        Public Property RelevencyToCosting As Boolean
        <CustomValidation>
        Public Property BulkMaterial As Boolean
        <CustomValidation>
        Public Property FixedQuantity As Boolean
        Public Property Yield As Decimal
        Public Property MakeUp As NullableBool
        ''' <summary>
        ''' Derived, not stored: returns ConversionFactor times Quantity when both are set,
        ''' otherwise Nothing, e.g. factor 2.5 and quantity 4 give 10. The empty setter discards any
        ''' assigned value, so writes, including those from deserializers, have no effect.
        ''' </summary>
        <CustomValidation>
        Public Property ConversionQuantity As Decimal?
            Get
                If ConversionFactor IsNot Nothing AndAlso Quantity IsNot Nothing Then
                    Return ConversionFactor*Quantity
                End If
                Return Nothing
            End Get
            Set(value As Decimal?)

            End Set
        End Property
        Public Property StringConversionFactor As String
        Public Property ComponentSpSType As Decimal
    End Class
    Public Class BillOfMaterialItemHeaderDTO
        Inherits BillOfMaterialItem

        <MaxRangeDecimal(12)>
        Public Property Location As Decimal?

        Public Property InfoCardId As Decimal?
        Public Property InfoCardNodeNumber As Decimal?
        Public Property InfoFieldId As Decimal?
        Public Property InfoFieldNodeNumber As Decimal?
        <MaxLength(2000)>
        Public Property Notes As String

        ''' <summary>
        ''' YAXLib leaves this out of XML output, so after a serialize and deserialize round trip it
        ''' falls back to False.
        ''' </summary>
        <YAXDontSerialize>
        Public Property IsNewEntity As Boolean = False

        ''' <summary>
        ''' Shadows rather than overrides, so code holding the object through a base type sees the
        ''' base ObjectType instead. Here the getter always yields BomItemHeader and the setter
        ''' ignores its value.
        ''' </summary>
        Public Shadows Property ObjectType As ObjectType
            Get
                Return ObjectType.BomItemHeader
            End Get
            Set(value As ObjectType)

            End Set
        End Property
    End Class

    ''' <summary>
    ''' The constructor used fixes the state: the first sets IsValid True and stores the item, while
    ''' the second sets IsValid False, records name and message, and leaves BomItem Nothing.
    ''' </summary>
    Public Class EmptyBomItemResultDTO
        Public Sub New(aBomitem As BillOfMaterialItemFullDTO)
            IsValid = True
            BomItem = aBomitem
        End Sub

        Public Sub New(aInvalidBomItemName As String, aErrorMessage As String)
            IsValid = False
            InvalidBomItemName = aInvalidBomItemName
            ErrorMessage = aErrorMessage
        End Sub

        Public Property BomItem As BillOfMaterialItemFullDTO
        ''' <summary>
        ''' This initializer runs before either constructor body, so the invalid constructor's False
        ''' is what remains.
        ''' </summary>
        Public Property IsValid As Boolean = True
        Public Property InvalidBomItemName As String
        Public Property ErrorMessage As String
    End Class

    Public Class CalculationFormulaDTO
        Public Property ID As Decimal
        <MaxLength(128)>
        Public Property Identifier As String
        <MaxLength(2000)>
        Public Property CalculationFormula As String
    End Class
End Namespace

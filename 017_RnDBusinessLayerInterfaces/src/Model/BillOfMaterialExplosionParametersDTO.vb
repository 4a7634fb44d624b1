' Models a bill-of-material header as a chain of classes: BillOfMaterialHeaderKey holds a nullable
' decimal key, one branch adds explosion inputs, and the other adds info card coordinates and then
' full header data. Limits are expressed only through attributes on the properties, and the one
' computed value, ConversionQuantity, is derived on each read.
Imports System.ComponentModel
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes

Namespace Model

    Public Class BillOfMaterialHeaderKey
        Inherits BaseDTO

        <IgnoreCompare>
        <MaxRangeDecimal(12)>
        Public Property SP As Decimal?
        <IgnoreCompare>
        <MaxRangeDecimal(12)>
        Public Property SP_Version As Decimal?
        <CustomValidation>
        <MaxRangeDecimal(12)>
        Public Property Alternative As Decimal?
        <CustomValidation>
        <MaxRangeDecimal(12)>
        Public Property Location As Decimal?
        <CustomValidation>
        <MaxRangeDecimal(2)>
        Public Property BomUsage As Decimal?
        ''' <summary>
        ''' ItemNumber is the only key property with no validation or comparison attribute.
        ''' </summary>
        Public Property ItemNumber As Decimal?

    End Class

    ''' <summary>
    ''' This is a sibling of BillOfMaterialHeaderKeyDTO, not a base of BillOfMaterialHeaderDTO, so
    ''' its BaseQuantity and Unit are declared separately from the header's properties of the same
    ''' names.
    ''' </summary>
    Public Class BillOfMaterialExplosionParametersDTO
        Inherits BillOfMaterialHeaderKey

        Public Property ExplosionDate As DateTimeOffset?
        Public Property IsDevelopment As String
        Public Property BaseQuantity As Decimal?
        Public Property Unit As String

    End Class

    Public Class BillOfMaterialHeaderKeyDTO
        Inherits BillOfMaterialHeaderKey
        Public Property InfoCardNodeNumber As Decimal?
        Public Property InfoFieldNodeNumber As Decimal?
        <IgnoreCompare>
        <MaxRangeDecimal(8)>
        Public Property InfoCard As Decimal?
        <MaxRangeDecimal(9)>
        Public Property InfoField As Decimal?
    End Class

    Public Class BillOfMaterialHeaderDTO
        Inherits BillOfMaterialHeaderKeyDTO
        Public Property MaterialValue As String
        <CustomValidation>
        <DataAnnotations.MaxLength(80)>
        Public Property Description As String
        Public Property LocationDescription As String
        Public Property BomUsageDescription As String
        <CustomValidation>
        <MaxRangeDecimal(16, 6)>
        Public Property BaseQuantity As Decimal?
        ''' <summary>
        ''' The String-prefixed companions are independent properties, and nothing in this class
        ''' keeps them in step with their Decimal counterparts.
        ''' </summary>
        Public Property StringBaseQuantity As String

        <CustomValidation>
        <DataAnnotations.MaxLength(80)>
        Public Property Unit As String
        <CustomValidation>
        <MaxRangeDecimal(38, 6)>
        Public Property ConversionFactor As Decimal?
        Public Property StringConversionFactor As String

        <CustomValidation>
        <DataAnnotations.MaxLength(80)>
        Public Property ToUnit As String
        <CustomValidation>
        <DataAnnotations.MaxLength(2)>
        Public Property CalculationFlag As String
        <CustomValidation>
        <MaxRangeDecimal(16, 6)>
        Public Property MinQuantity As Decimal?
        Public Property StringMinQuantity As String

        <CustomValidation>
        <MaxRangeDecimal(16, 6)>
        Public Property MaxQuantity As Decimal?
        Public Property StringMaxQuantity As String
        Public Property PlannedEffectiveDate As DateTimeOffset?
        ''' <summary>
        ''' The getter computes ConversionFactor times BaseQuantity on every read, so 2.5 and 4 give
        ''' 10, and if either is Nothing the result is Nothing. The setter ignores its value, so
        ''' assigning this property has no effect.
        ''' </summary>
        <CustomValidation>
        Public Property ConversionQuantity As Decimal?
            Get
                If Not ConversionFactor Is Nothing AndAlso Not BaseQuantity Is Nothing Then
                    Return ConversionFactor * BaseQuantity
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)

            End Set
        End Property
        Public Property StringConversionQuantity As String

        ''' <summary>
        ''' Unlike the key fields, these are non-nullable, so an unset value reads as 0 and can't be
        ''' told apart from an explicit 0.
        ''' </summary>
        Public Property DefaultLayout As Decimal
        Public Property DefaultLayoutVersion As Decimal

        Public Property EnableEditing As Boolean
        Public Property AllowPlantInitialization As Boolean
        Public Property InitialPlant As Decimal
        Public Property GridHeight As Decimal

        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool

        <DataAnnotations.MaxLength(40)>
        <IgnoreCompare>
        Public Property Format As String
    End Class

End Namespace

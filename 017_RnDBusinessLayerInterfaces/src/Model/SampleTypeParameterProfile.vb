' Hold one parameter profile as linked to a sample type, in two layers. The header DTO carries the
' identifying keys (ST, Version, PP, PP_Version), ordering values, scheduling frequency data and
' descriptions, with validation attributes bounding the decimals and string lengths. GetIdentifier
' joins the keys into one readable line. The full DTO adds the profile's attribute children.
Imports RnD.Common.Enums
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model

    ''' <summary>
    ''' total parameter profile
    ''' </summary>
    Public Class SampleTypeParameterProfileHeaderDTO
        Inherits ContextKeysDTO
        Implements IDTOWithPositionAndSequence

#Region " Identification properties "

        <IgnoreCompare>
        <MaxRangeDecimal(12)>
        Public Property ST As Decimal?

#End Region

#Region " Version properties "

        <MaxRangeDecimal(12, 4)>
        Public Property Version As Decimal?

#End Region

#Region " PP properties "

        <MaxRangeDecimal(12)>
        Public Property PP As Decimal?

#End Region

#Region " PPVERSION properties "

        <MaxRangeDecimal(12, 4)>
        Public Property PP_Version As Decimal?

#End Region

#Region " Sequence "

        ''' <summary>
        ''' Implementing IDTOWithSequence.Sequence while only IDTOWithPositionAndSequence is listed
        ''' means that interface inherits IDTOWithSequence. Sequence may be Nothing, but Position
        ''' below cannot.
        ''' </summary>
        Public Property Sequence As Decimal? Implements IDTOWithSequence.Sequence

#End Region

#Region " Position "

        Public Property Position As Decimal Implements IDTOWithPositionAndSequence.Position

#End Region

#Region " Profile Values "

        Public Property FrequencyType As FrequencyType

        ''' <summary>
        ''' As a non-nullable Decimal, an unset value reads as 0 rather than Nothing. LastCount
        ''' behaves the same way.
        ''' </summary>
        <Required>
        <MaxRangeDecimal(5)>
        Public Property FrequencyValue As Decimal

        <MaxLength(20)>
        Public Property FrequencyUnit As String

        Public Property InvertFrequency As NullableBool

        Public Property LastScheduled As DateTimeOffset?

        <Required>
        <MaxRangeDecimal(5)>
        Public Property LastCount As Decimal

        <MaxLength(40)>
        Public Property LastValue As String

#End Region

#Region " Inheritance properties "

        Public Property InheritAttributes As ThreeState

#End Region

#Region " Description "

        <MaxLength(80)>
        Public Property Description As String

#End Region

#Region " Short description "

        <MaxLength(20)>
        Public Property ShortDescription As String

#End Region

#Region " UseCurrentVersion "

        Public Property UseCurrentVersion As Boolean

#End Region

        ''' <summary>
        ''' String.Format writes a Nothing value or an empty nullable as an empty string, so missing
        ''' keys leave blank slots rather than failing. For example, ST 5, Version 1, PP 7,
        ''' ShortDescription "ABC" and PP_Version 2 give "ST: 5 STVersion: 1 PP: 7 PPShortDesc: ABC
        ''' PPVersion: 2.".
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return String.Format("ST: {0} STVersion: {1} PP: {2} PPShortDesc: {3} PPVersion: {4}.", ST, Version, PP, ShortDescription, PP_Version)
        End Function

    End Class

    ''' <summary>
    ''' Header data plus the profile's attributes.
    ''' </summary>
    Public Class SampleTypeParameterProfileFullDTO
        Inherits SampleTypeParameterProfileHeaderDTO

#Region " Attributes "

        <ChildObject>
        Public Property Attributes As IEnumerable(Of AttributeDTO)

#End Region

    End Class

End Namespace

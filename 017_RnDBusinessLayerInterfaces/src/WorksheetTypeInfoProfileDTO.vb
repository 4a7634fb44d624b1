' Describes the link between a WT/Version pair and an IP/IP_Version pair, together with its
' ordering, visibility, frequency and display settings. Required, MaxLength and MaxRangeDecimal
' attributes state the limits that validation checks. The full class extends the header with
' attributes and translation data.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

<HasUpshotModel("Validation.InfoProfile")>
Public Class WorksheetTypeInfoProfileHeaderDTO
    Inherits BaseDTO
    Implements IDTOWithPositionAndSequence

    ''' <summary>
    ''' Required on a Decimal? fails when the value is Nothing, so a missing WT is reported instead
    ''' of quietly defaulting to 0. The same holds for Version, IP and IP_Version.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12)>
    Public Property WT As Decimal?
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property Version As Decimal?


    <Required>
    <MaxRangeDecimal(12)>
    Public Property IP As Decimal?
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property IP_Version As Decimal?

    ''' <summary>
    ''' Sequence may be Nothing, but Position is a plain Decimal and always holds a value, 0 when
    ''' unset.
    ''' </summary>
    Public Property Sequence As Decimal? Implements IDTOWithPositionAndSequence.Sequence
    Public Property Position As Decimal Implements IDTOWithPositionAndSequence.Position

    Public Property IsProtected As ThreeState

    Public Property IsHidden As ThreeState


    Public Property FrequencyType As FrequencyType


    <Required>
    <MaxRangeDecimal(5)>
    Public Property FrequencyValue As Decimal


    <MaxLength(20)>
    Public Property FrequencyUnit As String


    Public Property InvertFrequency As NullableBool

    Public Property LastScheduled As System.Nullable(Of System.DateTimeOffset)


    <Required>
    <MaxRangeDecimal(5)>
    Public Property LastCount As Decimal


    <MaxLength(40)>
    Public Property LastValue As String


    Public Property InheritAttributes As ThreeState

    <MaxLength(80)>
    Public Property Description As String



    <MaxLength(20)>
    Public Property ShortDescription As String


    Public Property UseCurrentVersion As Boolean

    Public Property ImageLink As String

    <MaxLength(80)>
    Public Property DisplayTitle As String


    Public Overrides Function GetIdentifier() As String
        ' The IP label shows ShortDescription, not the IP number. For example, WT=5, Version=1,
        ' Sequence=2 and ShortDescription="Temp" give "WT: 5 Version: 1 Sequence: 2 IP: Temp.". A
        ' Nothing Sequence interpolates as an empty string.
        Return $"WT: {WT} Version: {Version} Sequence: {Sequence} IP: {ShortDescription}."
    End Function

End Class

Public Class WorksheetTypeInfoProfileFullDTO
    Inherits WorksheetTypeInfoProfileHeaderDTO
    Implements IConfigurationalDTOWithTranslations

    <ChildObjectAttribute>
    Public Property Attributes As IEnumerable(Of AttributeDTO)

    ''' <summary>
    ''' Translations and LocalizableProperties, a list of string key/value pairs, together implement
    ''' IConfigurationalDTOWithTranslations.
    ''' </summary>
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

End Class

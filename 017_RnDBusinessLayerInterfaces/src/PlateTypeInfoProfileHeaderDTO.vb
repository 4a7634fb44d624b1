' Describes how an info profile is attached to a plate type. It holds the PT and IP identifiers
' with their versions, sequence and position, protection and visibility states, scheduling
' frequency and last run, and display texts. Data annotations mark the required values and cap
' string lengths. PlateTypeInfoProfileFullDTO extends the header with child attributes and
' translations, and GetIdentifier builds a readable label from the key fields.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

''' <summary>
''' Tags the class with the model name Validation.InfoProfile.
''' </summary>
<HasUpshotModel("Validation.InfoProfile")>
Public Class PlateTypeInfoProfileHeaderDTO : Inherits BaseDTO : Implements Model.Interfaces.IDTOWithPositionAndSequence

#Region "Properties"
	''' <summary>
	''' The key values are Nullable, so they can be empty in memory, while Required makes validation
	''' reject Nothing.
	''' </summary>
	<Required()>
	<Validation.Attributes.MaxRangeDecimal(12)>
    Public Property PT As Nullable(Of Decimal)
    ''' <summary>
    ''' The PTV
    ''' </summary>
	<Required()>
	<Validation.Attributes.MaxRangeDecimal(12, 4)>
	Public Property Version As Nullable(Of Decimal)
	<Required()>
	<Validation.Attributes.MaxRangeDecimal(12)>
	Public Property IP As Nullable(Of Decimal)
	<Required()>
	<Validation.Attributes.MaxRangeDecimal(12, 4)>
	Public Property IP_Version As Nullable(Of Decimal)
	''' <summary>
	''' Sequence may be Nothing but Position is a plain Decimal, matching how
	''' IDTOWithPositionAndSequence declares them.
	''' </summary>
	Public Property Sequence As Nullable(Of Decimal) Implements Model.Interfaces.IDTOWithPositionAndSequence.Sequence
	Public Property Position As Decimal Implements Model.Interfaces.IDTOWithPositionAndSequence.Position
	Public Property IsProtected As ThreeState
	Public Property IsHidden As ThreeState
	Public Property FrequencyType As FrequencyType
	<Required()>
	<Validation.Attributes.MaxRangeDecimal(5)>
	Public Property FrequencyValue As Decimal
	<MaxLength(20)>
	Public Property FrequencyUnit As String
	Public Property InvertFrequency As NullableBool
	Public Property LastScheduled As Nullable(Of System.DateTimeOffset)
	<Required()>
	<Validation.Attributes.MaxRangeDecimal(5)>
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

#End Region

''' <summary>
''' Formats PT, Version and Sequence, then puts ShortDescription under the IP label. With PT 5,
''' Version 1, Sequence 2 and ShortDescription AB, it returns "PT: 5 Version: 1 Sequence: 2 IP:
''' AB.", and any Nothing value prints as empty.
''' </summary>
Public Overrides Function GetIdentifier() As String
        Return $"PT: {PT} Version: {Version} Sequence: {Sequence} IP: {ShortDescription}."
    End Function

End Class

''' <summary>
''' Adds child attributes, translations and localizable properties to the header fields.
''' </summary>
Public Class PlateTypeInfoProfileFullDTO : Inherits PlateTypeInfoProfileHeaderDTO : Implements Model.Interfaces.IConfigurationalDTOWithTranslations
    <ChildObjectAttribute()>
	Public Property Attributes As IEnumerable(Of Model.AttributeDTO)
	Public Property Translations As List(Of Model.TranslationDTO) Implements Model.Interfaces.IConfigurationalDTOWithTranslations.Translations
	Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements Model.Interfaces.IConfigurationalDTOWithTranslations.LocalizableProperties
End Class

' Describes a link between ST and IP records, following the same layout as the request template
' sample type. Each link is keyed by ST and IP with their versions, ordered by Position and
' Sequence, scheduled by the frequency fields, and flagged by three-state protection, hidden and
' inheritance settings. The header adds display fields such as ImageLink and DisplayTitle. The
' full class adds child attributes and translations, and only the full class implements the
' translation interface.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Attributes

Namespace Model
Public Class SampleTypeInfoProfileHeaderDTO
	Inherits RnD.Common.Interfaces.BaseDTO
	Implements IDTOWithPositionAndSequence

	<Required>
	<MaxRangeDecimal(12)>
	Public Property ST As Nullable(Of Decimal)

	<Required>
	<MaxRangeDecimal(12, 4)>
	Public Property Version As Nullable(Of Decimal)

	<Required>
	<MaxRangeDecimal(12)>
	Public Property IP As Nullable(Of Decimal)

	<Required>
	<MaxRangeDecimal(12, 4)>
	Public Property IP_Version As Nullable(Of Decimal)

	Public Property Sequence As Nullable(Of Decimal) Implements IDTOWithPositionAndSequence.Sequence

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

	Public Property LastScheduled As DateTimeOffset?

	''' <summary>
	''' LastCount is marked Required here, unlike in the request template link, but it is a
	''' non-nullable Decimal. It is never Nothing, so Required accepts 0.
	''' </summary>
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
		' Version belongs to ST and IP_Version belongs to IP. For example, ST 3 at version 1 with
		' IP 9 at version 2 and ShortDescription "P" reads "ST: 3 STVersion: 1 IP: 9 IPShortDesc:
		' P IPVersion: 2.".
		Return $"ST: {ST} STVersion: {Version} IP: {IP} IPShortDesc: {ShortDescription} IPVersion: {IP_Version}."
	End Function

End Class

Public Class SampleTypeInfoProfileFullDTO
	Inherits SampleTypeInfoProfileHeaderDTO
	Implements IConfigurationalDTOWithTranslations

	<ChildObject>
	Public Property Attributes As IEnumerable(Of AttributeDTO)


	Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

	Public Property LocalizableProperties As List(Of Global.RnD.Common.Utilities.CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

End Class
End Namespace

' Links a request template version to a child request template version and carries its scheduling
' data: delay, frequency, the last scheduled run with its count and value, and position and
' sequence for ordering. MaxRangeDecimal caps integer and fractional digits, MaxLength caps string
' lengths, and Required marks mandatory fields.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Public Class RequestTemplateRequestTemplateHeaderDTO
	Inherits BaseDTO
	Implements IDTOWithPositionAndSequence

	<Required>
	<MaxRangeDecimal(12)>
	Public Property RT() As Decimal?
	<Required>
	<MaxRangeDecimal(12, 4)>
	Public Property Version() As Decimal?
	<Required>
	<MaxRangeDecimal(12)>
	Public Property RT_Child() As Decimal?
	<Required>
	<MaxRangeDecimal(12, 4)>
	Public Property RT_Child_Version() As Decimal?
	Public Property Sequence As Decimal? Implements IDTOWithPositionAndSequence.Sequence
	Public Property Position As Decimal Implements IDTOWithPositionAndSequence.Position
	''' <summary>
	''' Allows whole values up to 999. Any nonzero fraction fails, since "0.x" already exceeds the 2
	''' characters allowed.
	''' </summary>
	<MaxRangeDecimal(3)>
	Public Property NrPlannedRq As Decimal?
	<Required>
	<MaxRangeDecimal(3)>
	Public Property Delay As Decimal
	Public Property DelayUnit As DelayUnit
	Public Property FrequencyType As FrequencyType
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
	Public Property InheritAttributes As ThreeState
	<MaxLength(80)>
	Public Property Description As String
	<MaxLength(20)>
	Public Property ShortDescription As String

	''' <summary>
	''' Builds a readable key from the parent and child ids and versions plus the child's short
	''' description. A Nothing value interpolates as empty text.
	''' </summary>
	Public Overrides Function GetIdentifier() As String
		Return $"RT: {RT} RTVersion: {Version} RTChild: {RT_Child} RTChildShortDesc: {ShortDescription} RTChildVersion: {RT_Child_Version}."
	End Function


	Public Property UseCurrentVersion As Boolean

End Class

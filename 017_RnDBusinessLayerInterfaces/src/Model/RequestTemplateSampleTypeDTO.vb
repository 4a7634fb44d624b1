' Describes a sample type linked into a request template, with validation attributes that bound
' each stored value. The header class holds the link's RT and ST keys with their versions, its
' ordering by Position and Sequence, the scheduling frequency and the last scheduling state. The
' full class extends the header with attributes marked as child objects. GetIdentifier builds a
' readable label from the keys, versions and short description.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Attributes

Namespace Model
Public Class RequestTemplateSampleTypeHeaderDTO
	Inherits RnD.Common.Interfaces.BaseDTO
	Implements IDTOWithPositionAndSequence

	<Required>
	<MaxRangeDecimal(12)>
	Public Property RT As Nullable(Of Decimal)

	<Required>
	<MaxRangeDecimal(12, 4)>
	Public Property Version As Nullable(Of Decimal)

	<Required>
	<MaxRangeDecimal(12)>
	Public Property ST As Nullable(Of Decimal)

	<Required>
	<MaxRangeDecimal(12, 4)>
	Public Property ST_Version As Nullable(Of Decimal)

	<MaxRangeDecimal(12)>
	Public Property SampleTypeContext As Nullable(Of Decimal)

	<MaxLength(20)>
	Public Property SampleTypeContextDescription As String

	<MaxLength(80)>
	Public Property Description As String

	<MaxLength(20)>
	Public Property ShortDescription As String

	''' <summary>
	''' Delay is a non-nullable Decimal, so it is never Nothing and Required accepts its default of
	''' 0. The same holds for FrequencyValue, so only the range attribute bounds either value.
	''' </summary>
	<Required>
	<MaxRangeDecimal(3)>
	Public Property Delay As Decimal

	Public Property Sequence As Nullable(Of Decimal) Implements IDTOWithPositionAndSequence.Sequence

	Public Property Position As Decimal Implements IDTOWithPositionAndSequence.Position

	Public Property FrequencyType As FrequencyType

	<Required>
	<MaxRangeDecimal(5)>
	Public Property FrequencyValue As Decimal

	<MaxLength(20)>
	Public Property FrequencyUnit As String

	Public Property InvertFrequency As NullableBool

	Public Property LastScheduled As DateTimeOffset?

	<MaxRangeDecimal(5)>
	Public Property LastCount As Decimal

	<MaxLength(40)>
	Public Property LastValue As String

	Public Property InheritAttributes As ThreeState

	<MaxRangeDecimal(3)>
	Public Property NumberOfPlannedSamples As Nullable(Of Decimal)

	Public Property UseCurrentVersion As Boolean

	Public Overrides Function GetIdentifier() As String
		' For example, RT 5, Version 1, ST 7, ShortDescription "X" and ST_Version 2 give "RT: 5
		' RTVersion: 1 ST: 7 STShortDesc: X STVersion: 2.". A value that is Nothing leaves its
		' slot empty.
		Return $"RT: {RT} RTVersion: {Version} ST: {ST} STShortDesc: {ShortDescription} STVersion: {ST_Version}."
	End Function

End Class


Public Class RequestTemplateSampleTypeFullDTO
	Inherits RequestTemplateSampleTypeHeaderDTO

	<ChildObject>
	Public Property Attributes As IEnumerable(Of AttributeDTO)

End Class
End Namespace

' Describes one parameter specification at the position given by Sequence, tied to a parameter
' definition ID and version and to an info card node and field. Each limit, spec, deviation and
' target value is offered twice: read-only as text and settable as Double?. SetValue takes a
' number, a text and a property name together.
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Model.Interfaces

Namespace Model
	Public Interface IParameterSpecification
		Inherits IStandardCustomizationObject

		ReadOnly Property ID As decimal?
		ReadOnly Property Sequence As Decimal
		ReadOnly Property ParameterDefinition As decimal?
		ReadOnly Property ParameterDefinitionVersion As decimal?
		ReadOnly Property InfoCard As Decimal
		ReadOnly Property InfoCardNode As Decimal
		ReadOnly Property InfoFieldNode As Decimal
		ReadOnly Property OrderNumber As Decimal
		Overloads ReadOnly Property ShortDescription As String
		Overloads ReadOnly Property Description As String
		ReadOnly Property FrequencyType As FrequencyType
		ReadOnly Property StringLowLimit As String
		ReadOnly Property StringHighLimit As String
		ReadOnly Property StringLowSpec As String
		ReadOnly Property StringHighSpec As String
		ReadOnly Property StringLowDeviation As String
		ReadOnly Property StringHighDeviation As String
		ReadOnly Property StringTarget As String
		ReadOnly Overloads Property Attributes As IReadOnlyCollection(Of IAttribute)

		Property Unit As String
		Property Format As String
		Property ValueS As String
		Property LowLimit As Double?
		Property HighLimit As Double?
		Property LowSpec As Double?
		Property HighSpec As Double?
		Property LowDeviation As Double?
		Property HighDeviation As Double?
		Property Target As Double?
		Property RelativeLowDeviation As String
		Property RelativeHighDeviation As String
		Property WarningLimit As String
		Property WarningSpec As String
		Property WarningTarget As String

		''' <summary>
		''' aProperty names which value to set; both a Double? and a String are passed, so one call
		''' can supply either form.
		''' </summary>
		Sub SetValue(aValueF As Double?, aValueS As String, aProperty As String)

	End Interface
End Namespace

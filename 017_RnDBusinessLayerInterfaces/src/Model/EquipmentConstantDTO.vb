' Carries one constant attached to a versioned piece of equipment, its value held as a number in
' ValueF, as text in ValueS, or both, together with unit and format. Optional links to a sample,
' parameter group, parameter and method each pair an id with a node number. All validation comes
' from the attributes.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
	Public Class EquipmentConstantDTO
		Inherits BaseDTO
		Implements Interfaces.IDTOWithSequence, Global.RnD.Common.Interfaces.IHasValues, Global.RnD.Common.Interfaces.IEntityWithChartAssignment
		''' <summary>
		''' Required on a Nullable property fails validation when the value is Nothing, so both
		''' equipment id and version must be set.
		''' </summary>
		<Required()>
		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property EquipmentId() As System.Nullable(Of Decimal)
		<Required()>
		<Validation.Attributes.MaxRangeDecimal(12, 4)>
		Public Property EquipmentVersion() As System.Nullable(Of Decimal)

		Public Property Sequence() As System.Nullable(Of Decimal) Implements Interfaces.IDTOWithSequence.Sequence

		<MaxLength(20)>
		Public Property Constant As String
		Public Property ManuallyEntered As NullableBool
		Public Property ValueF As System.Nullable(Of Double) Implements IHasValues.ValueF
		<MaxLength(2000)>
		Public Property ValueS As String Implements IHasValues.ValueS
		''' <summary>
		''' These implement IHasUnitAndFormat, which is not listed in Implements, so it reaches the
		''' class through one of the listed interfaces; neither has a length limit.
		''' </summary>
		Public Property Unit As String Implements IHasUnitAndFormat.Unit
		Public Property Format As String Implements IHasUnitAndFormat.Format

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property [Sample] As System.Nullable(Of [Decimal])
		<MaxLength(20)>
		Public Property SampleShortDescription As String

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property ParameterGroup() As System.Nullable(Of [Decimal])
		<Validation.Attributes.MaxRangeDecimal(9)>
		Public Property ParameterGroupNode As System.Nullable(Of [Decimal])

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property Parameter() As System.Nullable(Of [Decimal])
		<Validation.Attributes.MaxRangeDecimal(9)>
		Public Property ParameterNode As System.Nullable(Of [Decimal])

		<Validation.Attributes.MaxRangeDecimal(12)>
		Public Property Method As System.Nullable(Of [Decimal])
		<Validation.Attributes.MaxRangeDecimal(9)>
		Public Property MethodNode As System.Nullable(Of [Decimal])
		<MaxLength(20)>
		Public Property MethodShortDescription As String

		<MaxLength(80)>
		Public Property EquipmentDescription As String

	End Class
End Namespace

' Describes a bill-of-material implosion as a header with a root value, an implosion id and a flat
' Results list of rows. Each row links a parent to a child by number, material, version and
' location, and adds its level, path, alternative, usage and item number. Both classes inherit
' BaseDTO, and the constructor regions are empty, so every member starts at its type default.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Validation
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model
	Public Class BillOfMaterialImplosionDTO : Inherits BaseDTO

#Region "Properties"
		Public Property RootSpecValue As String
		Public Property ImplosionId As Decimal
		''' <summary>
		''' Not initialised here, so it stays Nothing until a list is assigned.
		''' </summary>
		Public Property Results As List(Of BillOfMaterialImplosionItemDTO)

#End Region

#Region "Constructor"

#End Region

	End Class


	Public Class BillOfMaterialImplosionItemDTO : Inherits BaseDTO

#Region "Properties"

		Public Property Sequence As Decimal

		<IgnoreCompareAttribute>
		<MaxRangeDecimal(12)> Public Property SP As Decimal?

		''' <summary>
		''' A value longer than 20 characters fails DataAnnotations validation.
		''' </summary>
		<MaxLength(20)> Public Property MaterialValue As String

		<IgnoreCompareAttribute>
		<MaxRangeDecimal(12)> Public Property SP_Version As Decimal?

		<MaxRangeDecimal(12)> Public Property Location As Decimal?

		Public Property LocationShortDescription As String

		Public Property ChildSP As Decimal
		<MaxLength(20)> Public Property ChildMaterialValue As String
		<MaxRangeDecimal(8)> Public Property ChildSpVersion As Decimal?
		<MaxRangeDecimal(12)> Public Property ChildLocation As Decimal?

		Public Property ChildLocationShortDescription As String

		Public Property Level As Decimal?
		Public Path As String
		<MaxRangeDecimal(2)> Public Property Alternative As Decimal?
		<MaxRangeDecimal(2)> Public Property BomUsage As Decimal?
		<MaxRangeDecimal(4)> Public Property ItemNumber As Decimal?
		Public Property IsRecursive As Boolean
#End Region

#Region "Constructor"

#End Region

	End Class


End Namespace

' Extends a BOM line with the extra data needed to show it as a node of an exploded, multi-level
' tree: quantity display text, an error message, a level, an image link and child items of the
' same type. Both constructors pass every argument straight to BomItem, so the base class does all
' the mapping. That includes storing the component number as BomItemId and setting Yield. The
' added properties are not set here and stay empty until callers fill them.
Imports System.Collections.Generic
Imports RnD.Common.Enums

Namespace Model.Belmebex
	Public Class BomExplosionItem
		Inherits BomItem

		''' <summary>
		''' Yield is not passed here, so the base constructor leaves it at its default of 100.
		''' </summary>
		Public Sub New(ByVal sp As Decimal?, materialValue As String, sp_version As Decimal?, ByVal alternative As Decimal?, bomUsage As Decimal?,
					   componentSp As Decimal, componentMaterialValue As String, componentSpVersion As Decimal?, componentLocation As Decimal,
					   componentLocationShortDescription As String, componentUniqueId As Decimal, enableUnitEditing As Boolean,
					   ByVal assemblyScrap As Decimal?, componentScrap As Decimal?, leadTimeOffset As Decimal?, itemCategory As String,
					   issueLocation As String, bomItemType As String, operationalStep As Decimal?, ByVal code As String, alternativeGroup As String,
					   alternativePriority As Decimal, relevencyToCosting As Boolean, bulkMaterial As Boolean, fixedQuantity As Boolean,
					   makeUp As NullableBool, sequence As Decimal, quantity As Decimal?, minimumQuantity As Decimal?, maximumQuantity As Decimal?,
					   unit As String, conversionFactor As Decimal?, toUnit As String, calculationFlag As Boolean)
			MyBase.New(sp, materialValue, sp_version, alternative, bomUsage, componentSp, componentMaterialValue, componentSpVersion,
					   componentLocation, componentLocationShortDescription, componentUniqueId, enableUnitEditing, assemblyScrap, componentScrap,
					   leadTimeOffset, itemCategory, issueLocation, bomItemType, operationalStep, code, alternativeGroup, alternativePriority,
					   relevencyToCosting, bulkMaterial, fixedQuantity, makeUp, sequence, quantity, minimumQuantity, maximumQuantity, unit,
					   conversionFactor, toUnit, calculationFlag)
		End Sub

		''' <summary>
		''' Same as the other constructor, but the given yield replaces the default of 100 (for
		''' example 95 gives Yield = 95).
		''' </summary>
		Public Sub New(ByVal sp As Decimal?, materialValue As String, sp_version As Decimal?, ByVal alternative As Decimal?, bomUsage As Decimal?,
					   componentSp As Decimal, componentMaterialValue As String, componentSpVersion As Decimal?, componentLocation As Decimal,
					   componentLocationShortDescription As String, componentUniqueId As Decimal, enableUnitEditing As Boolean,
					   ByVal assemblyScrap As Decimal?, componentScrap As Decimal?, leadTimeOffset As Decimal?, itemCategory As String,
					   issueLocation As String, bomItemType As String, operationalStep As Decimal?, ByVal code As String, alternativeGroup As String,
					   alternativePriority As Decimal, relevencyToCosting As Boolean, bulkMaterial As Boolean, fixedQuantity As Boolean,
					   makeUp As NullableBool, sequence As Decimal, quantity As Decimal?, minimumQuantity As Decimal?, maximumQuantity As Decimal?,
					   unit As String, conversionFactor As Decimal?, toUnit As String, calculationFlag As Boolean, yield As Decimal)
			MyBase.New(sp, materialValue, sp_version, alternative, bomUsage, componentSp, componentMaterialValue, componentSpVersion,
					   componentLocation, componentLocationShortDescription, componentUniqueId, enableUnitEditing, assemblyScrap, componentScrap,
					   leadTimeOffset, itemCategory, issueLocation, bomItemType, operationalStep, code, alternativeGroup, alternativePriority,
					   relevencyToCosting, bulkMaterial, fixedQuantity, makeUp, sequence, quantity, minimumQuantity, maximumQuantity, unit,
					   conversionFactor, toUnit, calculationFlag, yield)
		End Sub

		''' <summary>
		''' Quantity as display text, kept apart from the numeric Quantity inherited from BomItem;
		''' nothing here keeps the two in step.
		''' </summary>
		Public Property StringQuantity As String
		Public Property QuantityFormat As String
		''' <summary>
		''' Holds a message for a line whose explosion failed; it is Nothing unless a caller sets
		''' it.
		''' </summary>
		Public Property ExplosionError As String
		''' <summary>
		''' Depth of this item in the exploded tree; it is 0 until assigned.
		''' </summary>
		Public Property BomLevel As Decimal
		Public Property ImageLink As String
		''' <summary>
		''' Child lines of this item, which makes the type recursive; it is Nothing, not an empty
		''' list, until a caller assigns it, so walkers must check for Nothing.
		''' </summary>
		Public Property Items As List(Of BomExplosionItem)
	End Class
End Namespace

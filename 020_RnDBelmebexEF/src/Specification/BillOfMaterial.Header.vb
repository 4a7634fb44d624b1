' Reads bill-of-material header data through the session's data context and prepares it for
' callers. GetBomHeader finds a header by specification, version and info card and field nodes,
' then maps it to a full DTO with translated units and filled-in location and usage descriptions.
' IsUnitAllowedForMaterial checks a unit first against the material's base unit and then against
' its issue unit at a location. AddBomHeaderLayout takes the info field's own BOM header layout,
' or else its definition's default, and passes that layout's LY to AddBomHeaderLayoutEntity.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF

Namespace Specification
Partial Public Class BillOfMaterial
	Inherits BusinessObject
	Implements IBillOfMaterial

	Public Function GetBomHeader(
		aSpecId As Decimal,
		aSpecVersion As Decimal,
		aInfoCardId As Decimal,
		aInfoCardNode As Decimal,
		aInfoFieldId As Decimal,
		aInfoFieldNode As Decimal) As BillOfMaterialFullDTO Implements IBillOfMaterial.GetBomHeader


		' Matching uses only spec, version and the two node values, and this query sees only rows
		' already saved.
		Dim lBomHeader = Session.Context.RndvBomHeader.Where(Function(x) x.SP = aSpecId AndAlso x.SP_VERSION = aSpecVersion AndAlso x.ICNODE = aInfoCardNode AndAlso x.IINODE = aInfoFieldNode).FirstOrDefault()
		If lBomHeader Is Nothing Then
			' Falls back to entities the context tracks but has not saved yet, so a header added
			' earlier in the same session is still found.
			lBomHeader = (From lEntry In Session.Context.ChangeTracker.Entries(Of RndvBomHeader)() Where lEntry.Entity.SP = aSpecId AndAlso lEntry.Entity.SP_VERSION = aSpecVersion AndAlso lEntry.Entity.ICNODE = aInfoCardNode AndAlso lEntry.Entity.IINODE = aInfoFieldNode Select lEntry.Entity).FirstOrDefault()
		End If

		If lBomHeader Is Nothing Then
			' When neither saved nor tracked data holds the header, callers get Nothing rather
			' than an exception.
			Return Nothing
		End If

		Dim lBomHeaderObject = New BillOfMaterialFullDTO()

		BomAssembler.Map(lBomHeader, lBomHeaderObject)
		' Units are translated after mapping, so the DTO carries translated unit text rather than
		' the stored value.
		lBomHeaderObject.ToUnit = UnitPropertyHandler.GetTranslatedUnit(lBomHeaderObject.ToUnit)
		lBomHeaderObject.Unit = UnitPropertyHandler.GetTranslatedUnit(lBomHeaderObject.Unit)

		' Uses the loaded navigation property when present, otherwise looks the location up by LO;
		' an unknown LO yields an empty description rather than Nothing.
		If lBomHeader.RndvLo IsNot Nothing Then
			lBomHeaderObject.LocationDescription = lBomHeader.RndvLo.DESCRIPTION
		Else
			Dim lLocation = Session.Context.RndvLo.FirstOrDefault(Function(x) x.LO = lBomHeader.LO)
			If lLocation IsNot Nothing Then
				lBomHeaderObject.LocationDescription = lLocation.DESCRIPTION
			Else
				lBomHeaderObject.LocationDescription = String.Empty
			End If
		End If

		' Same fallback as for location: navigation property first, then lookup by BOM_USAGE, then
		' an empty string.
		If lBomHeader.RndvBomUsage IsNot Nothing Then
			lBomHeaderObject.BomUsageDescription = lBomHeader.RndvBomUsage.SHORT_DESC
		Else
			Dim lBomUsage = Session.Context.RndvBomUsage.FirstOrDefault(Function(x) x.BOM_USAGE = lBomHeader.BOM_USAGE)
			If lBomUsage IsNot Nothing Then
				lBomHeaderObject.BomUsageDescription = lBomUsage.SHORT_DESC
			Else
				lBomHeaderObject.BomUsageDescription = String.Empty
			End If
		End If

		Dim lMaterial = GetMaterialOfSpecification(aSpecId)

		Return lBomHeaderObject

	End Function

	Public Sub AddBomHeader(aHeaderDto As BillOfMaterialHeaderDTO, iFullBomDto As BillOfMaterialFullDTO) Implements IBillOfMaterial.AddBomHeader
		BomAssembler.Map(aHeaderDto, iFullBomDto)
	End Sub

	Public Function IsUnitAllowedForMaterial(aMaterialId As Decimal, aMaterialSource As String, aLocation As Decimal?, aMaterialUoM As String) As Boolean Implements IBillOfMaterial.IsUnitAllowedForMaterial
		' Materials with source "ELRIVEL" are accepted without any unit check.
		If aMaterialSource = "ELRIVEL" Then
			Return True
		End If
		' The base unit check compares against the unit's main property, while the location check
		' below uses the unit exactly as passed in.
		Dim lUnitMainProperty = UnitPropertyHandler.GetUnitMainProperty(aMaterialUoM)

		Dim lRndvMaterial = Session.Context.RndvMaterial.FirstOrDefault(Function(x) x.MA = aMaterialId AndAlso x.BASE_UOM = lUnitMainProperty)
		If lRndvMaterial IsNot Nothing Then
			Return True
		End If

		' With no location the lookup is skipped, so a unit that fails the base unit check is
		' rejected.
		Dim lRndvMaterialLo = If(aLocation.HasValue, Session.Context.RndvMaterialLo.FirstOrDefault(Function(x) x.MA = aMaterialId AndAlso x.LO = aLocation.Value AndAlso x.ISSUE_UOM = aMaterialUoM), Nothing)
		Return (lRndvMaterialLo IsNot Nothing)
	End Function

	Public Sub AddBomHeaderLayout(aInfoField As SpecificationInfoItemRecord)
		'Get the Current BOmHeaderLayout
		Dim lLayout = Session.Context.RndvIeLy.FirstOrDefault(Function(x) x.IE = aInfoField.II AndAlso x.VERSION = aInfoField.IE_VERSION.Value AndAlso x.RndvLy.LY_TP = LayoutType.BOMHeader)
		If lLayout Is Nothing Then
			Dim lDefaultLayout As RndvLy = GetDefaultLayoutOfInfoFieldDefinition(aInfoField.RndvIe, LayoutType.BOMHeader)
			If lDefaultLayout Is Nothing Then
				' Having neither an own layout nor a default stops the call with a translated
				' BusinessException.
				Throw New BusinessException(GetTranslatedException("LayoutNotFound"))
			End If
			'Clone This Layout
			AddBomHeaderLayoutEntity(aInfoField, lDefaultLayout.LY)
		Else
			AddBomHeaderLayoutEntity(aInfoField, lLayout.LY)
		End If
	End Sub

End Class


End Namespace

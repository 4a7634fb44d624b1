' Copies a bill of materials from one specification info field to another during a merge, and
' gives the rest of the partial class lazily created helpers and assemblers. MergeBomInfofieldData
' finds the source BOM header by spec, version and node numbers. It maps the header to a DTO,
' rekeys it to the target and maps it back into a new entity added to the shared Session.Context.
' It then repeats this for each BOM item and each item attribute, filling the target DTO as it
' goes. Each helper property builds its object with the current Session on first access and reuses
' that instance afterwards.
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.EF.Belmebex
Imports RnD.BusinessLayer.EF.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Resources
Imports RnD.BusinessLayer.Interfaces.Belmebex.Parameter
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Belmebex.EF.Model
Imports RnD.Belmebex.EF.ModelAssemblers
Imports System.Data.Entity.Infrastructure
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
Partial Public Class SpecificationInfoCards
	Inherits RnD.BusinessLayer.EF.Base.InfoCardBase
	Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoCards

#Region " Variables "

#End Region

	' for merges, set BOM BOM Header spec id and version to target spec, then update grid layout
	Private Sub MergeBomInfofieldData(aSourceSpecId As Decimal, aSourceSpecVersion As Decimal, aSourceInfoField As SpecificationInfoItemRecord, aTargetInfoField As SpecificationInfoItemRecord, aTargetSpecValue As String, aTargetInfoFieldDto As InfoFieldDTO)

		' Matches on the source spec id and version plus the source info card and info field node
		' numbers. FirstOrDefault yields Nothing when no header exists, and then the whole merge
		' is skipped.
		Dim lNodeBomHeader As RndvBomHeader = (From x In Session.Context.RndvBomHeader Where x.SP = aSourceSpecId AndAlso x.SP_VERSION = aSourceSpecVersion AndAlso x.ICNODE = aSourceInfoField.ICNODE AndAlso x.IINODE = aSourceInfoField.IINODE).FirstOrDefault

		If lNodeBomHeader IsNot Nothing Then
			' The source entity is copied through a DTO, rekeyed, and mapped into a fresh
			' RndvBomHeader, so the new entity is a separate object from the tracked source
			' header.
			Dim lBomHeader As New BillOfMaterialFullDTO
			Dim lRndvBomHeader As New RndvBomHeader
			BomAssembler.Map(lNodeBomHeader, lBomHeader)
			' The key fields sit on base types of the DTO, hence the casts. Spec, version, card,
			' field and both node numbers all come from the target info field.
			DirectCast(lBomHeader, BillOfMaterialHeaderKey).SP = aTargetInfoField.SP
			DirectCast(lBomHeader, BillOfMaterialHeaderKey).SP_Version = aTargetInfoField.SP_VERSION
			DirectCast(lBomHeader, BillOfMaterialHeaderKeyDTO).InfoCard = aTargetInfoField.IC
			DirectCast(lBomHeader, BillOfMaterialHeaderKeyDTO).InfoCardNodeNumber = aTargetInfoField.ICNODE
			DirectCast(lBomHeader, BillOfMaterialHeaderKeyDTO).InfoField = aTargetInfoField.II
			DirectCast(lBomHeader, BillOfMaterialHeaderKeyDTO).InfoFieldNodeNumber = aTargetInfoField.IINODE

			BomAssembler.Map(lBomHeader, lRndvBomHeader)

			' Both layout updates run after the rekeyed entity exists but before it gets its audit
			' message and is added to the context.
			BillOfMaterial.UpdateBomItemGridLayoutToCurrentVersion(lRndvBomHeader)

			' here, update header layout to target layout version
			BillOfMaterial.UpdateBomHeaderLayoutToCurrentVerion(aSourceInfoField, aTargetInfoField)

			' Tags the new header with the BomMerge description before it is queued on the
			' context.
			BillOfMaterial.SetAuditMessage(lRndvBomHeader, What.BomMerge.GetDescription())
			Session.Context.RndvBomHeader.AddFast(Session.Context, lRndvBomHeader)

			' The caller's DTO gets the rekeyed header. Its item list is replaced by an empty
			' list, so it ends up holding only the items copied below.
			aTargetInfoFieldDto.BillOfMaterial = lBomHeader
			aTargetInfoFieldDto.BillOfMaterial.BomItems = New List(Of BillOfMaterialItemFullDTO)
			' ToList takes a snapshot of the source items before any new items are added to the
			' context in the loop.
			For Each lNodeBomItem In lNodeBomHeader.RndvBomItem.ToList
				Dim lRndvBomItem As New RndvBomItem
				Dim lBomItem As New BillOfMaterialItemFullDTO

				BomAssembler.Map(lNodeBomItem, lBomItem)
				' Each copied item takes the target spec and version, and its material value is
				' set to aTargetSpecValue. Only the node numbers are rekeyed on the item header
				' part; card and field ids are not set here.
				DirectCast(lBomItem, BillOfMaterialItem).SP = aTargetInfoField.SP
				DirectCast(lBomItem, BillOfMaterialItem).MaterialValue = aTargetSpecValue
				DirectCast(lBomItem, BillOfMaterialItem).SP_Version = aTargetInfoField.SP_VERSION
				DirectCast(lBomItem, BillOfMaterialItemHeaderDTO).InfoCardNodeNumber = aTargetInfoField.ICNODE
				DirectCast(lBomItem, BillOfMaterialItemHeaderDTO).InfoFieldNodeNumber = aTargetInfoField.IINODE

				BomAssembler.Map(lBomItem, lRndvBomItem)

				' The item DTO is returned to the caller whether or not the entity is added below.
				aTargetInfoFieldDto.BillOfMaterial.BomItems.Add(lBomItem)

				' Searches only the context's Local set, meaning entities already tracked, not the
				' database. The key is target spec, version and nodes, item number, the header's
				' alternative and component spec. When a match exists, the copy is not added and
				' gets the BomItemMerge message instead of BomMoveItem.
				Dim lDuplicate = From x In Session.Context.RndvBomItem.Local
								 Where x.SP = aTargetInfoField.SP AndAlso x.SP_VERSION = aTargetInfoField.SP_VERSION AndAlso
								  x.ICNODE = aTargetInfoField.ICNODE AndAlso x.IINODE = aTargetInfoField.IINODE AndAlso
								  x.ITEM_NUMBER = lRndvBomItem.ITEM_NUMBER AndAlso x.ALTERNATIVE = lRndvBomHeader.ALTERNATIVE AndAlso
								  x.COMPONENT_SP = lRndvBomItem.COMPONENT_SP

				If Not lDuplicate.Any Then
					BillOfMaterial.SetItemAuditMessage(lRndvBomItem, What.BomMoveItem.GetDescription())
					Session.Context.RndvBomItem.AddFast(Session.Context, lRndvBomItem)
				Else
					BillOfMaterial.SetItemAuditMessage(lRndvBomItem, What.BomItemMerge.GetDescription())
				End If

				' Attributes are copied for every item, including ones found to be duplicates
				' above.
				Dim lAttributes As New List(Of AttributeDTO)
				For Each lAttribute In lNodeBomItem.RndvBomItemAu.ToList
					Dim mAttributeDto As New RnD.BusinessLayer.Interfaces.Model.AttributeDTO
					' Going through AttributeDTO moves the parent id and version to the target
					' spec. The node numbers, item number, alternative, LO and BOM usage are then
					' taken from the new item and header, so the attribute hangs off the copied
					' item.
					RnD.BusinessLayer.EF.Common.CustomMapper.Map(lAttribute, mAttributeDto)
					mAttributeDto.ParentVersion = aTargetInfoField.SP_VERSION
					mAttributeDto.ParentId = aTargetInfoField.SP

					Dim lNewAttribute As New RndvBomItemAu
					RnD.BusinessLayer.EF.Common.CustomMapper.Map(mAttributeDto, lNewAttribute)
					lNewAttribute.ICNODE = aTargetInfoField.ICNODE
					lNewAttribute.IINODE = aTargetInfoField.IINODE
					lNewAttribute.ITEM_NUMBER = lRndvBomItem.ITEM_NUMBER
					lNewAttribute.ALTERNATIVE = lRndvBomHeader.ALTERNATIVE
					lNewAttribute.LO = lRndvBomItem.LO
					lNewAttribute.BOM_USAGE = lRndvBomItem.BOM_USAGE
					' Uses the plain DbSet Add, unlike the AddFast calls used for headers and
					' items.
					Session.Context.RndvBomItemAu.Add(lNewAttribute)

					Dim lNewAttributeDto As New AttributeDTO
					' The returned attribute DTO is built from the new entity, so it carries the
					' target keys rather than the source ones.
					RnD.BusinessLayer.EF.Common.CustomMapper.Map(lNewAttribute, lNewAttributeDto)

					lAttributes.Add(lNewAttributeDto)
				Next
				lBomItem.Attributes = lAttributes
			Next

			' Runs once after all items and attributes are copied, over the complete item list
			' held by the target DTO.
			BillOfMaterial.UpdateBomItemAttributes(aTargetInfoFieldDto.BillOfMaterial.BomItems)


		End If

	End Sub


	''' <summary>
	''' When aSpecVersion is omitted, version 0 is passed to FindFast. The found info card record
	''' goes to GetInfoFields with True.
	''' </summary>
	Public Function GetInfoFieldsOfInfoCard(aInfoCardId As Decimal, aInfoCardNode As Decimal, aSpecId As Decimal, Optional aSpecVersion As Decimal = 0) As IEnumerable(Of BusinessLayer.Interfaces.Model.InfoFieldDTO) Implements BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoCards.GetInfoFieldsOfInfoCard
		Dim lIc = Session.Context.RndvSpIc.FindFast(Session.Context, aSpecId, aSpecVersion, aInfoCardId, aInfoCardNode)

		Return SpecificationInfoFields.GetInfoFields(lIc, True)
	End Function
	

	''' <summary>
	''' Same lazy pattern as the properties below: create on first read, cache in the backing field,
	''' return the cached instance on every later read.
	''' </summary>
	Public ReadOnly Property SpecificationAssembler() As ModelAssemblers.SpecificationAssembler
		Get
			If _mSpecificationAssembler Is Nothing Then
				_mSpecificationAssembler = New ModelAssemblers.SpecificationAssembler
			End If
			Return _mSpecificationAssembler
		End Get
	End Property

	''' <summary>
	''' Built with the current Session, so it works against the same context as this class.
	''' </summary>
	Public ReadOnly Property SpreadSheetInfoField As SpecificationSpreadSheetInfoField
		Get
			If _mSpecificationSpreadSheetInfoField Is Nothing Then
				_mSpecificationSpreadSheetInfoField = New SpecificationSpreadSheetInfoField(Session)
			End If
			Return _mSpecificationSpreadSheetInfoField

		End Get
	End Property

	Public ReadOnly Property SpecificationInfoFieldAssembler() As SpecificationInfoFieldAssembler
		Get
			If _mSpecificationInfoFieldAssembler Is Nothing Then
				_mSpecificationInfoFieldAssembler = New SpecificationInfoFieldAssembler
			End If
			Return _mSpecificationInfoFieldAssembler
		End Get
	End Property

	''' <summary>
	''' This property and the private SpecificationInfoField property each keep their own backing
	''' field, so they create two separate SpecificationInfoField instances.
	''' </summary>
	Public ReadOnly Property SpecificationInfoFields As SpecificationInfoField
		Get
			If _mSpecificationInfoFields Is Nothing Then
				_mSpecificationInfoFields = New SpecificationInfoField(Session)
			End If
			Return _mSpecificationInfoFields
		End Get
	End Property

	Public ReadOnly Property History() As BusinessLayer.EF.History.History
		Get
			If _mHistory Is Nothing Then
				_mHistory = New BusinessLayer.EF.History.History(Session)
			End If
			Return _mHistory
		End Get
	End Property

	Public ReadOnly Property InfoCardAssembler() As ModelAssemblers.SpecificationInfoCardAssembler
		Get
			If _mInfoCardAssembler Is Nothing Then
				_mInfoCardAssembler = New ModelAssemblers.SpecificationInfoCardAssembler
			End If
			Return _mInfoCardAssembler
		End Get
	End Property

	Private ReadOnly Property ParameterSpecSetAssembler() As ParameterSpecSetAssembler
		Get
			If _mParameterSpecSetAssembler Is Nothing Then
				_mParameterSpecSetAssembler = New ParameterSpecSetAssembler
			End If
			Return _mParameterSpecSetAssembler
		End Get
	End Property

	''' <summary>
	''' Supplies the layout, audit and attribute-update calls used by MergeBomInfofieldData.
	''' </summary>
	Public ReadOnly Property BillOfMaterial() As BillOfMaterial
		Get
			If _mBom Is Nothing Then
				_mBom = New BillOfMaterial(Session)
			End If
			Return _mBom
		End Get
	End Property

	Public ReadOnly Property PPSG() As SpecificationPPSG
		Get
			If _mPpsg Is Nothing Then
				_mPpsg = New SpecificationPPSG(Session)
			End If
			Return _mPpsg
		End Get
	End Property

	Public ReadOnly Property InfoFieldPPSG() As ParameterSpecSet.InfoFieldParameterSpecSet
		Get
			If _mInfofieldPpsg Is Nothing Then
				_mInfofieldPpsg = New ParameterSpecSet.InfoFieldParameterSpecSet(Session)
			End If
			Return _mInfofieldPpsg
		End Get
	End Property

	''' <summary>
	''' Private helper, created on demand with the current Session like the public helpers.
	''' </summary>
	Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
		Get
			If _mTimeZone Is Nothing Then
				_mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
			End If
			Return _mTimeZone
		End Get
	End Property

	Public ReadOnly Property Attributes As SpecificationInfoCardAttributes
		Get
			If _mSpecificationInfoCardAttributes Is Nothing Then
				_mSpecificationInfoCardAttributes = New SpecificationInfoCardAttributes(Session)
			End If

			Return _mSpecificationInfoCardAttributes
		End Get
	End Property

	''' <summary>
	''' Used by MergeBomInfofieldData to map in both directions: source entity to DTO, and rekeyed
	''' DTO back to a new entity.
	''' </summary>
	Private ReadOnly Property BomAssembler As BillOfMaterialAssembler
		Get
			If _mBillOfMaterialAssembler Is Nothing Then
				_mBillOfMaterialAssembler = New BillOfMaterialAssembler()
			End If
			Return _mBillOfMaterialAssembler
		End Get
	End Property

	''' <summary>
	''' Separate instance from the one returned by SpecificationInfoFields; both are built from the
	''' same Session.
	''' </summary>
	Private ReadOnly Property SpecificationInfoField As SpecificationInfoField
		Get
			If _mSpecificationInfoField Is Nothing Then
				_mSpecificationInfoField = New SpecificationInfoField(Session)
			End If
			Return _mSpecificationInfoField
		End Get
	End Property

	''' <summary>
	''' Created without a Session, like the other assemblers, since only the helper classes above
	''' take one.
	''' </summary>
	Private ReadOnly Property AttributeAssembler As ModelAssemblers.SpecificationInfoCardAttributeAssembler
		Get
			If _mAttributeAssembler Is Nothing Then
				_mAttributeAssembler = New ModelAssemblers.SpecificationInfoCardAttributeAssembler
			End If
			Return _mAttributeAssembler
		End Get
	End Property


End Class
End Namespace

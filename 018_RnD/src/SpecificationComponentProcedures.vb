' Connects the business layer to custom component-declaration hooks for specifications, and also
' loads allergens and components to add by ID or by short description. Each hook method wraps the
' incoming DTOs (component lists, BOM explosion items, group-by components and an optional info
' card) in model objects. It then calls the matching IComponentDeclarationGroupOperations method
' and unwraps the results back into DTOs. The rollup methods write the results into the same DTO
' objects they received, matching items by GUID, and return those objects. The short-description
' lookups search all headers and then defer to the ID overloads.
Imports RnD.API.Procedures
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.ExtensionMethods

Friend Class SpecificationComponentProcedures
	Inherits Procedure
	Implements API.Procedures.ISpecificationComponentProcedures

	Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
		MyBase.New(aBusinessFactorySession)
	End Sub

	''' <summary>
	''' Returns Nothing when no full allergen DTO exists for the ID; otherwise it wraps the DTO in a
	''' Belmebex.Allergen bound to API.
	''' </summary>
	Public Function GetAllergen(aAllergenId As Decimal) As Belmebex.IAllergen Implements ISpecificationComponentProcedures.GetAllergen
		Dim lAllergenDto As AllergenDTO = BusinessObjectFactory.Belmebex.Allergen.GetFull(aAllergenId)
		If lAllergenDto Is Nothing Then
			Return Nothing
		End If
		Return New Belmebex.Allergen(lAllergenDto, API)
	End Function

	Public Function GetAllergen(aShortDescription As String) As Belmebex.IAllergen Implements ISpecificationComponentProcedures.GetAllergen
		If aShortDescription Is Nothing Then
			Throw New ArgumentNullException(NameOf(aShortDescription))
		End If

		' Loads every allergen header and takes the first whose short description matches, so
		' later duplicates are never reached. The match is then reloaded in full through the ID
		' overload.
		Dim lAllergenDto = BusinessObjectFactory.Belmebex.Allergen.GetHeaders.ToList _
			.FirstOrDefault(Function(x) x.ShortDescription = aShortDescription)
		If lAllergenDto Is Nothing Then
			Return Nothing
		End If
		Return GetAllergen(lAllergenDto.ID.Value)
	End Function


	Function GetComponentToAdd(aComponentId As Decimal) As Model.ISpecificationComponent Implements ISpecificationComponentProcedures.GetComponentToAdd
		' Only a header with this ID that is marked active qualifies, so an inactive component
		' yields Nothing. The header's ObjectVersion supplies the version key for the request
		' below.
		Dim lComponentDto As ComponentHeaderDTO = BusinessObjectFactory.Belmebex.Component.GetHeaders.ToList _
		.FirstOrDefault(Function(x) x.ID.Equals(aComponentId) AndAlso x.Active = NullableBool.True)
		If lComponentDto Is Nothing Then
			Return Nothing
		End If

		' Requests the components to add for exactly one ID/version key in the specification
		' context, and wraps the first result as a specification component.
		Return New Belmebex.SpecificationComponent(BusinessObjectFactory.Belmebex.InfoFieldComponentList.GetComponentsToAdd( _
							New List(Of GenericDTOKeys) From {New GenericDTOKeys With {.ID = aComponentId, .Version = lComponentDto.ObjectVersion.Value}}, Nothing, ObjectType.Specification).First, API)
	End Function

	Function GetComponentToAdd(aShortDescription As String) As Model.ISpecificationComponent Implements ISpecificationComponentProcedures.GetComponentToAdd
		If aShortDescription Is Nothing Then
			Throw New ArgumentNullException(NameOf(aShortDescription))
		End If
		' This match ignores the active flag, but the ID overload then requires it. If the first
		' header named "ABC" is inactive, the result is Nothing.
		Dim lComponentDto As ComponentHeaderDTO = BusinessObjectFactory.Belmebex.Component.GetHeaders.ToList _
			.FirstOrDefault(Function(x) x.ShortDescription = aShortDescription)
		If lComponentDto Is Nothing Then
			Return Nothing
		End If
		Return GetComponentToAdd(lComponentDto.ID.Value)

	End Function

	Friend Function ExecuteAfterComponentsGrouping(aCompList As BusinessLayer.Interfaces.Model.ComponentListFullDTO, aCustomFunction As IComponentDeclarationGroupOperations, aInfoCard As BusinessLayer.Interfaces.Model.InfoCardFullDTO) As List(Of ComponentFullDTO) Implements ISpecificationComponentProcedures.ExecuteAfterComponentsGrouping
		Dim lComponentSpecificationList As ISpecificationComponentList
		' The customization object for the component list must implement
		' ISpecificationComponentList, or DirectCast throws InvalidCastException.
		lComponentSpecificationList = DirectCast(BusinessLayerAPI.GetCustomizationObject(aCompList), ISpecificationComponentList)
		Dim lListObj As IInfoCard = Nothing
		If aInfoCard IsNot Nothing Then
			lListObj = New InfoCard(Of EF.RndvSpIc, EF.RndvSpIcAu, EF.RndvSpIi)(aInfoCard, API, Nothing)
		End If
		Dim lList = aCustomFunction.ExecuteAfterComponentsGrouping(lComponentSpecificationList, lListObj).Components
		' Every component the hook returns must expose its ComponentFullDTO through
		' IHasInternalDTO. The DTOs are returned in the hook's order.
		Return lList.Select(Function(lComponent) CType(lComponent, Model.IHasInternalDTO(Of ComponentFullDTO)).InternalDTO).ToList()
	End Function

	Friend Function OnIntermediateRollup(aIntermediateRollup As BusinessLayer.Interfaces.Model.ComponentListIntermediateRollup, aContributionQuantity As Decimal, aSumofBomItems As Decimal, aCurrentBomExplosionItem As BusinessLayer.Interfaces.Model.BillOfMaterialExplosionItemDTO, aUnit As String, aInfoCard As BusinessLayer.Interfaces.Model.InfoCardFullDTO, aCustomFunction As IComponentDeclarationGroupOperations) As BusinessLayer.Interfaces.Model.ComponentListIntermediateRollup Implements ISpecificationComponentProcedures.OnIntermediateRollup
		Dim lIntermediates As List(Of IIntermediateRollup) = New List(Of IIntermediateRollup)
		Dim lCurrentLevelComponent As List(Of IIntermediateRollup) = New List(Of IIntermediateRollup)
		' Both lists are wrapped the same way: GUID, quantity, the component-list customization
		' object and the mapped BOM explosion item. A specification component is built from
		' GroupBy only when both the BOM item and its GroupBy are present.
		For Each item In aIntermediateRollup.Intermadiates
			Dim lItemGroupDec As Belmebex.SpecificationComponent = If(item.BomExplosionItem IsNot Nothing AndAlso item.BomExplosionItem.GroupBy IsNot Nothing, New Belmebex.SpecificationComponent(item.BomExplosionItem.GroupBy, API), Nothing)
			lIntermediates.Add(New Belmebex.IntermediateRollup(item.GUID, item.Quantity, BusinessLayerAPI.GetCustomizationObject(item.ComponentList), Mappers.Map(item.BomExplosionItem), lItemGroupDec))
		Next
		For Each item In aIntermediateRollup.CurrentLevelComponents
			Dim lItemGroupDec As Belmebex.SpecificationComponent = If(item.BomExplosionItem IsNot Nothing AndAlso item.BomExplosionItem.GroupBy IsNot Nothing, New Belmebex.SpecificationComponent(item.BomExplosionItem.GroupBy, API), Nothing)
			lCurrentLevelComponent.Add(New Belmebex.IntermediateRollup(item.GUID, item.Quantity, BusinessLayerAPI.GetCustomizationObject(item.ComponentList), Mappers.Map(item.BomExplosionItem), lItemGroupDec))
		Next
		Dim lInfoCardObj As IInfoCard = Nothing
		If aInfoCard IsNot Nothing Then
			lInfoCardObj = New InfoCard(Of EF.RndvSpIc, EF.RndvSpIcAu, EF.RndvSpIi)(aInfoCard, API, Nothing)
		End If
		Dim lCurrentGroupDec As Belmebex.SpecificationComponent = If(aCurrentBomExplosionItem IsNot Nothing AndAlso aCurrentBomExplosionItem.GroupBy IsNot Nothing, New Belmebex.SpecificationComponent(aCurrentBomExplosionItem.GroupBy, API), Nothing)
		Dim lIntermediateRollups As Belmebex.IntermediateRollups = New Belmebex.IntermediateRollups() With {.Intermediate = lIntermediates, .CurrentComponents = lCurrentLevelComponent}
		Dim lCustomHookResult = aCustomFunction.OnIntermediateRollup(lIntermediateRollups, aContributionQuantity, aSumofBomItems, Mappers.Map(aCurrentBomExplosionItem), lCurrentGroupDec, aUnit, lInfoCardObj)
		' The write-back goes into the DTOs inside aIntermediateRollup, so the same instance is
		' returned carrying the changes. Entries the hook leaves out of its result keep their
		' values.
		UpdateIntermediateComponents(aIntermediateRollup, lCustomHookResult)
		UpdateCurrentLevelComponents(aIntermediateRollup, lCustomHookResult)
		Return aIntermediateRollup
	End Function

	Private Shared Sub UpdateIntermediateComponents(aIntermediateRollup As BusinessLayer.Interfaces.Model.ComponentListIntermediateRollup, aCustomHookResult As IIntermediateRollups)
		' Each hook item is matched to its DTO by GUID. First throws InvalidOperationException if
		' the hook reports a GUID that is not in Intermadiates.
		For Each item In aCustomHookResult.Intermediate
			Dim lItem = aIntermediateRollup.Intermadiates.First(Function(x) x.GUID = item.GUID)
			' The component list is always replaced by the DTO unwrapped from the hook's list.
			' GetInternalDTO throws unless that list is a BaseCustomisationObject of
			' ComponentListFullDTO.
			lItem.ComponentList = item.ComponentList.GetInternalDTO(Of BusinessLayer.Interfaces.Model.ComponentListFullDTO)()
			' The quantity changes only when it differs. For example, a DTO quantity of 5 and a
			' hook quantity of 3 set Quantity to 3, and when a BOM explosion item exists its
			' quantity is copied from the hook's BOM item.
			If item.Quantity <> lItem.Quantity Then
				If lItem.BomExplosionItem IsNot Nothing Then
					lItem.BomExplosionItem.Quantity = item.BomExplosionItem.Quantity
				End If
				lItem.Quantity = item.Quantity
			End If
		Next
	End Sub

	''' <summary>
	''' Applies the same GUID-matched write-back as UpdateIntermediateComponents, but to
	''' CurrentLevelComponents and the hook's CurrentComponents.
	''' </summary>
	Private Shared Sub UpdateCurrentLevelComponents(aIntermediateRollup As BusinessLayer.Interfaces.Model.ComponentListIntermediateRollup, aCustomHookResult As IIntermediateRollups)
		For Each item In aCustomHookResult.CurrentComponents
			Dim lItem = aIntermediateRollup.CurrentLevelComponents.First(Function(x) x.GUID = item.GUID)
			Dim lComponents = item.ComponentList.GetInternalDTO(Of BusinessLayer.Interfaces.Model.ComponentListFullDTO)()

			lItem.ComponentList = lComponents
			If item.Quantity <> lItem.Quantity Then
				If lItem.BomExplosionItem IsNot Nothing Then
					lItem.BomExplosionItem.Quantity = item.BomExplosionItem.Quantity
				End If
				lItem.Quantity = item.Quantity
			End If
		Next
	End Sub

	Friend Function OnRawMaterialRollup(aCurrentComponents As IntermadiateComponents, aContributionQuantity As Decimal, aUnit As String, aInfoCard As InfoCardFullDTO, aCustomFunction As IComponentDeclarationGroupOperations) As IntermadiateComponents Implements ISpecificationComponentProcedures.OnRawMaterialRollup
		' Handles a single raw-material item by building the same wrapper as an intermediate
		' entry, with the GroupBy component only when it is present.
		Dim lgroup As Belmebex.SpecificationComponent = If(aCurrentComponents.BomExplosionItem IsNot Nothing AndAlso aCurrentComponents.BomExplosionItem.GroupBy IsNot Nothing, New Belmebex.SpecificationComponent(aCurrentComponents.BomExplosionItem.GroupBy, API), Nothing)
		Dim lInfoCardST As IInfoCard = Nothing
		If aInfoCard IsNot Nothing Then
			lInfoCardST = New InfoCard(Of EF.RndvSpIc, EF.RndvSpIcAu, EF.RndvSpIi)(aInfoCard, API, Nothing)
		End If
		Dim lRowMaterialRollup = New Belmebex.IntermediateRollup(aCurrentComponents.GUID, aCurrentComponents.Quantity, BusinessLayerAPI.GetCustomizationObject(aCurrentComponents.ComponentList), Mappers.Map(aCurrentComponents.BomExplosionItem), lgroup)
		Dim lCustomHookSTResult = aCustomFunction.OnRawMaterialRollup(lRowMaterialRollup, aContributionQuantity, aUnit, lInfoCardST)
		' The component list and quantity are overwritten unconditionally from the hook result,
		' and the BOM explosion item is left untouched. The same object is returned.
		aCurrentComponents.ComponentList = lCustomHookSTResult.ComponentList.GetInternalDTO(Of BusinessLayer.Interfaces.Model.ComponentListFullDTO)()
		aCurrentComponents.Quantity = lCustomHookSTResult.Quantity
		Return aCurrentComponents
	End Function


End Class

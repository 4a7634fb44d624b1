' Holds the quantity and price arithmetic shared by calculators over trees of materials that know
' their parent and children. The three public tree walks build on each other and must run in
' order: rolled-up quantities first, then relative quantities from each parent's rolled-up value,
' then rescaled quantities from those relative values. The price helpers compute one material's
' contributed price and add children's contributions into the parent's rolled-up price, so
' children must be priced before their parent. The flag methods only set the two abstract
' properties, and nothing in this class reads them.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF

Public MustInherit Class QuantityCalculatorBase(Of T As IHasQuantitiesIdentifiersParentAndChildren(Of T, T)) : Implements IQuantityCalculatorBase(Of T)
	Protected ReadOnly mSession As ISession(Of RnDConnection)

	Public Sub New(aSession As ISession(Of RnDConnection))
		mSession = aSession
	End Sub

	Protected Enum UseQuantity
		Rescaled
		Rolledup
	End Enum

	Public MustOverride Property CalculationInProcess As Boolean Implements IQuantityCalculatorBase(Of T).CalculationInProcess
	Public MustOverride Property CalculationsEnabled As Boolean Implements IQuantityCalculatorBase(Of T).CalculationsEnabled

	''' <summary>
	''' The rolled-up quantity of a material is the sum of its children's quantities (children
	''' first when aRecursive); a material without children rolls up its own quantity.
	''' </summary>
	Public Sub CalculateMaterialRolledUpQuantities(aMaterial As T, Optional aRecursive As Boolean = True) Implements IQuantityCalculatorBase(Of T).CalculateMaterialRolledUpQuantities
		If aMaterial Is Nothing Then Return
		If aMaterial.Children Is Nothing OrElse aMaterial.Children.Count = 0 Then
			aMaterial.RolledupQuantity = aMaterial.Quantity
			Return
		End If
		Dim lSum As Double = 0
		For Each lChild In aMaterial.Children
			' Children are updated first, but the sum adds each child's Quantity, not its
			' rolled-up value. For example, children with quantities 2 and 3 give 5.
			If aRecursive Then CalculateMaterialRolledUpQuantities(lChild, True)
			lSum += lChild.Quantity
		Next
		aMaterial.RolledupQuantity = lSum
	End Sub

	''' <summary>
	''' Each child's share of its parent's rolled-up quantity, in percent (0 under a parent that
	''' rolls up nothing); the root is 100 percent of itself.
	''' </summary>
	Public Sub CalculateRelativeQuantities(aMaterial As T, Optional aRecursive As Boolean = True) Implements IQuantityCalculatorBase(Of T).CalculateRelativeQuantities
		If aMaterial Is Nothing Then Return
		' Only a material without a parent is set to 100. A subtree root that has a parent keeps
		' its current relative quantity.
		If aMaterial.Parent Is Nothing Then aMaterial.RelativeQuantity = 100
		If aMaterial.Children Is Nothing Then Return
		For Each lChild In aMaterial.Children
			' For example, a child quantity of 2 under a rolled-up 5 gives 40.
			lChild.RelativeQuantity = If(aMaterial.RolledupQuantity <> 0, lChild.Quantity / aMaterial.RolledupQuantity * 100, 0)
			If aRecursive Then CalculateRelativeQuantities(lChild, True)
		Next
	End Sub

	''' <summary>
	''' Pre-order: each child's rescaled quantity is its relative share of its parent's rescaled
	''' quantity; the material handed in keeps its own.
	''' </summary>
	Public Sub CalculateReScaledQuantities(aMaterial As T) Implements IQuantityCalculatorBase(Of T).CalculateReScaledQuantities
		If aMaterial Is Nothing OrElse aMaterial.Children Is Nothing Then Return
		For Each lChild In aMaterial.Children
			' For example, a parent rescaled quantity of 50 and a child relative quantity of 40
			' give 20.
			lChild.RescaledQuantity = aMaterial.RescaledQuantity * lChild.RelativeQuantity / 100
			CalculateReScaledQuantities(lChild)
		Next
	End Sub

	Protected Sub DoPriceCalculations(aMaterial As IHasCalculatedQuantities, aMaterialPrice As IHasPriceValuesAndCalculatedValues,
																	 aParentMaterial As IHasCalculatedQuantities, aHasChildren As Boolean,
																	 aPriceCalculationResultDTO As IHasCalculatedPrices,
																	 Optional aUseQuantity As UseQuantity = UseQuantity.Rolledup)

		If aMaterialPrice IsNot Nothing Then
			Dim lPriceMultiplier As Double = 1
			' With a parent, the multiplier is the parent's rolled-up quantity, or in rescaled
			' mode the parent's rescaled quantity (0 when this material's own rescaled quantity is
			' 0). A root uses its own quantity, or its own rescaled quantity in rescaled mode.
			If aParentMaterial IsNot Nothing Then
				If aUseQuantity = UseQuantity.Rolledup Then
					lPriceMultiplier = aParentMaterial.RolledupQuantity
				ElseIf aMaterial.RescaledQuantity = 0 Then
					lPriceMultiplier = 0
				Else
					lPriceMultiplier = aParentMaterial.RescaledQuantity
				End If
			Else
				lPriceMultiplier = If(aUseQuantity = UseQuantity.Rolledup, aMaterial.Quantity, aMaterial.RescaledQuantity)
			End If
			If aHasChildren Then
				If aMaterialPrice.Price.HasValue Then
					aPriceCalculationResultDTO.ResolvedPrice = aMaterialPrice.Price
				Else
					' A parent material without its own price is priced from its children's
					' rolled-up price, and the multiplier is divided by its own rolled-up (or
					' rescaled) quantity. A Double tested by If counts as true when nonzero, so a
					' zero quantity gives multiplier 0 instead of a division.
					aPriceCalculationResultDTO.ResolvedPrice = aPriceCalculationResultDTO.RolledupPrice
					Dim rolledupQuantity As Double = If(aUseQuantity = UseQuantity.Rolledup, aMaterial.RolledupQuantity, aMaterial.RescaledQuantity)
					If rolledupQuantity Then
						lPriceMultiplier = lPriceMultiplier / rolledupQuantity
					Else
						lPriceMultiplier = 0
					End If
				End If
				' The contributed price is the relative percent of the resolved price times the
				' multiplier: for example 40 × 10 / 100 × 5 = 20, and a discount of 10 then lowers
				' it to 18.
				aPriceCalculationResultDTO.ContributedPrice = (aMaterial.RelativeQuantity * aPriceCalculationResultDTO.ResolvedPrice) / 100 * lPriceMultiplier
				If aMaterialPrice.Discount IsNot Nothing Then
					If aMaterialPrice.Discount <> 0 Then
						aPriceCalculationResultDTO.ContributedPrice = aPriceCalculationResultDTO.ContributedPrice - (((aPriceCalculationResultDTO.ContributedPrice) * CDbl(aMaterialPrice.Discount)) / 100)
					End If
				End If
			Else
				aPriceCalculationResultDTO.ResolvedPrice = aMaterialPrice.Price
				aPriceCalculationResultDTO.ContributedPrice = ((aMaterial.RelativeQuantity * aPriceCalculationResultDTO.ResolvedPrice) / 100) * lPriceMultiplier
				If aMaterialPrice.Discount IsNot Nothing Then
					If aMaterialPrice.Discount <> 0 Then
						aPriceCalculationResultDTO.ContributedPrice = aPriceCalculationResultDTO.ContributedPrice - (((aPriceCalculationResultDTO.ContributedPrice) * CDbl(aMaterialPrice.Discount)) / 100)
					End If
				End If
			End If

			' The results are written back onto the price object as well as onto the result DTO.
			aMaterialPrice.RolledupPrice = aPriceCalculationResultDTO.RolledupPrice
			aMaterialPrice.ResolvedPrice = aPriceCalculationResultDTO.ResolvedPrice
			aMaterialPrice.ContributedPrice = aPriceCalculationResultDTO.ContributedPrice
		End If
	End Sub

	Protected Sub AddToParentPriceRolledup(aPrice As IHasCalculatedPrices, aPriceForChild As IHasCalculatedPrices)
		If aPriceForChild IsNot Nothing Then
			If aPriceForChild.ContributedPrice IsNot Nothing Then
				' The first contribution sets the parent's total and later ones add to it. A
				' missing child price or contribution leaves the total unchanged, and nothing here
				' resets it between runs.
				If aPrice.RolledupPrice Is Nothing Then
					aPrice.RolledupPrice = aPriceForChild.ContributedPrice
				Else
					aPrice.RolledupPrice += aPriceForChild.ContributedPrice
				End If
			End If
		End If
	End Sub

	Public Sub SuspendCalculations() Implements IQuantityCalculatorBase(Of T).SuspendCalculations
		CalculationInProcess = True
	End Sub

	Public Sub ResumeCalculations() Implements IQuantityCalculatorBase(Of T).ResumeCalculations
		CalculationInProcess = False
	End Sub

	Public Sub DisableCalculations() Implements IQuantityCalculatorBase(Of T).DisableCalculations
		CalculationsEnabled = False
	End Sub

	Public Sub EnableCalculations() Implements IQuantityCalculatorBase(Of T).EnableCalculations
		CalculationsEnabled = True
	End Sub
End Class

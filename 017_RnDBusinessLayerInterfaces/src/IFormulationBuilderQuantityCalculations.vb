' Extends the quantity calculator over CalculationsData with a price calculation that takes a
' material together with its parent material.
Imports RnD.Model.EF

Public Interface IFormulationBuilderQuantityCalculations
	Inherits IQuantityCalculatorBase(Of CalculationsData)

	Function CalculatePrices(aMaterial As CalculationsData, aParentMaterial As CalculationsData) As FormulationPriceCalculationResultDTO

End Interface

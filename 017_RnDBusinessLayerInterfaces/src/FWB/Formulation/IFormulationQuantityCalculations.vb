' Declares quantity calculations for formulation materials on top of the shared quantity
' calculator base. It covers recalculating every quantity from a result material, reacting after
' one quantity changes, converting between absolute and relative quantities against a parent, and
' computing parameter, price and rolled-up component quantities.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Collections.Generic

Namespace FWB.Formulation
    Public Interface IFormulationQuantityCalculations
        Inherits IQuantityCalculatorBase(Of FormulationMaterialDTO)

        Function GetPointer() As IntPtr

        Sub CalculateAllMaterialQuantities(ByVal aResultMat As FormulationMaterialDTO)
        Sub OnAfterChangeMaterialQuantity(ByVal aResultMat As FormulationMaterialDTO)

        ''' <summary>
        ''' Derives a material quantity from its current quantity and a new relative quantity, using
        ''' the parent material as reference.
        ''' </summary>
        Function GetNewMaterialQtyFromNewRelativeQty(ByVal aCurMaterialQty As Double, ByVal aNewRelativeQuantity As Double, ByVal aCurParentMaterial As FormulationMaterialDTO) As Double
        ''' <summary>
        ''' Reverse direction of the method above: derives a relative quantity from a new rescaled
        ''' quantity against the parent.
        ''' </summary>
        Function GetNewMaterialRelativeQtyFromNewRescaledQty(ByVal aCurMaterialRelativeQty As Double, ByVal aNewRescaledQuantity As Double, ByVal aCurParentMaterial As FormulationMaterialDTO) As Double

        Sub CalculateParameterQuantities(ByVal aMaterial As FormulationMaterialDTO)
        Sub BuildRolledupFormulationComponentList(ByVal aMaterial As FormulationMaterialDTO)
        Sub CalculatePriceQuantities(ByVal aResultMat As FormulationMaterialDTO)

        ''' <summary>
        ''' Overload that writes its results into the supplied list of
        ''' FormulationPriceCalculationResultDTO instead of returning them.
        ''' </summary>
        Sub CalculatePriceQuantities(ByVal aPriceIdentifier As FormulationPriceIdentifier, ByVal aFormulationMaterial As FormulationMaterialDTO, ByVal aListOfChanges As List(Of FormulationPriceCalculationResultDTO))

        ''' <summary>
        ''' Overload working on MaterialWithChildsDTO with a price header, appending to the given
        ''' list of prices.
        ''' </summary>
        Sub CalculatePriceQuantities(ByVal aPriceHeader As PriceHeaderDTO, ByVal aMaterial As MaterialWithChildsDTO, ByVal aParentMaterial As MaterialWithChildsDTO, ByVal aListOfPrices As List(Of FormulationPriceDTO))

        Sub AdjustMakeUpMaterial(ByVal aMaterial As FormulationMaterialDTO)

    End Interface
End Namespace

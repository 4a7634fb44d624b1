' Declares the contract for prices on formulation materials: a paged lookup of price headers,
' mapping EF price rows to DTOs, saving or updating them, computing results for a column, and
' building prices for one material or a list at an effective date.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace FWB.Formulation
    Public Interface IFormulationPrices
        ''' <summary>
        ''' aSkip and aTake page the result, which is wrapped in an ODataWrapper of PriceHeaderDTO.
        ''' </summary>
        Function GetFormulationPricesPossibilities(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer) As ODataWrapper(Of PriceHeaderDTO)

        Function LoadPricesForSpecs(aMaterial As MaterialWithChildsDTO, aSelectedItemsList As List(Of PriceHeaderDTO)) As List(Of List(Of FormulationPriceDTO))

        Function MapMaterialPrices(ByVal aMaterialDTO As FormulationMaterialDTO, ByVal aPricesFromDb As List(Of RndvFmMatPrice)) As List(Of FormulationPriceDTO)

        ''' <summary>
        ''' Takes the EF material and its DTO; Update and Save below handle a single price row or
        ''' DTO.
        ''' </summary>
        Sub SaveOrUpdate(ByVal aMaterialFromDb As RndvFmMat, ByVal aMaterialDTO As FormulationMaterialDTO)
        Sub Update(ByVal aFormulationPriceFromDb As RndvFmMatPrice, ByVal aFormulationPriceDTO As FormulationPriceDTO)
        Sub Save(ByVal aRequestId As Decimal, ByVal aMaterialUniqueId As Decimal, ByVal aFormulationPriceDTO As FormulationPriceDTO)
        Function DoComputations(aMaterialuniqueId As Decimal, aColumnIdentifier As String, aRq As RequestFullDTO) As List(Of FormulationPriceCalculationResultDTO)

        ReadOnly Property PlantLoType As Decimal
        ''' <summary>
        ''' aPricesToFetch holds tuples of two decimals and a boolean; only this single-material
        ''' overload takes a sync material.
        ''' </summary>
        Sub BuildPrices(aMat As FormulationMaterialDTO, aEffectiveDate As DateTimeOffset, aPricesToFetch As List(Of Tuple(Of Decimal, Decimal, Boolean)), Optional aSyncMaterial As FormulationMaterialDTO = Nothing)

        Sub BuildPrices(aMaterials As List(Of FormulationMaterialDTO), aEffectiveDate As DateTimeOffset, aPricesToFetch As List(Of Tuple(Of Decimal, Decimal, Boolean)))
    End Interface
End Namespace

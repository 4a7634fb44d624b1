' Loads a request's formulation materials from the Entity Framework context as DTOs, each carrying
' its parameters, calculated parameters, attributes, components, rolled-up components, prices and
' image link. It then links them into a tree under the level-0 material and runs quantity
' calculations on it. TriggerCalculations re-runs only the steps that the CalculationsFor value
' selects, and DecodeColumnIdentifier derives that value from a grid column name. All calculation
' steps go through the shared QuantityCalculator, which DisableCalculations and EnableCalculations
' switch off and on; while it is off, ComputeCalculatedParameters returns Nothing without
' evaluating.
Imports System.Data.Entity
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Messages
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.BusinessLayer.Interfaces.Model
Imports LorriVio.Logger
Imports RnD.Common.Model
Imports RnD.Common.Attributes.Licenses
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Belmebex.Compositions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Nutritionals
Imports RnD.BusinessLayer.Interfaces.Belmebex.Packaging
Imports RnD.BusinessLayer.Interfaces.Belmebex.Processes
Imports RnD.BusinessLayer.Interfaces.Belmebex.Claims
Imports RnD.BusinessLayer.Interfaces.Belmebex.SalesCodes
Imports RnD.BusinessLayer.Interfaces.Belmebex.Documents
Imports RnD.BusinessLayer.Interfaces.Belmebex.Parameters
Imports RnD.BusinessLayer.Interfaces.Common
Namespace Formulation
    Partial Public Class FormulationMaterials
        Inherits FWBBusinessObject
        Implements IFormulationMaterials

#Region "Getting of materials"

        ''' <summary>
        ''' Returns one unlinked DTO per material row of the request, in query order. The Include
        ''' calls eager-load the related collections in the same query, so the later Select and
        ''' ToList calls read data that is already loaded.
        ''' </summary>
        <BaseLicense()>
        Public Function GetFormulationMaterialsFlat(aRequestId As Decimal) As List(Of FormulationMaterialDTO) Implements IFormulationMaterials.GetFormulationMaterialsFlat
            Dim lResults As New List(Of FormulationMaterialDTO)
            For Each lMat In Session.Context.RndvFmMat.Include(Function(aMat) aMat.RndvFmPs).Include(Function(aMat) aMat.RndvFmCPs).Include(Function(aMat) aMat.RndvFmMatPrice).Include(Function(aMat) aMat.RndvFmComp).Include(Function(aMat) aMat.RndvFmRolledupComp).Include(Function(aMat) aMat.RndvFmMatAu).Where(Function(aMat) aMat.RQ = aRequestId)

                Dim lData As FormulationMaterialDTO = CustomMapper.RndvFmMat_FullDtoCompiled.Invoke(lMat)

                ' The specification is looked up only when both its number and version are
                ' positive; otherwise SpecificationUniqueId and Description keep whatever the
                ' mapper set.
                If lData.Specification > 0 AndAlso lData.SpecificationVersion > 0 Then
                    Dim lSp = Session.Context.RndvSp.FindFast(Session.Context, lData.Specification, lData.SpecificationVersion)
                    lData.SpecificationUniqueId = lSp.UNIQUE_ID
                    lData.Description = lSp.DESCRIPTION
                End If

                lData.Unit = UnitPropertyHandler.GetTranslatedUnit(lMat.UNIT)

                lData.Parameters = lMat.RndvFmPs.Select(CustomMapper.RndvFmPs_FullDtoCompiled).ToList
                lData.CalculatedParameters = lMat.RndvFmCPs.Select(CustomMapper.RndvFmCPs_FullDtoCompiled).ToList
                lData.Attributes = FormatAttributeValues(lMat.RndvFmMatAu.Select(CustomMapper.RndvFmMatAu_FullDtoCompiled).ToList)
                ' Components and rolled-up components are fetched by a separate call per material,
                ' keyed by request id and MaterialUniqueID, not from the included collections.
                lData.Components = MaterialComponents.GetFormulationComponentList(aRequestId, lData.MaterialUniqueID)
                lData.RolledupComponents = MaterialComponents.GetFormulationRolledupComponentList(aRequestId, lData.MaterialUniqueID)
                lData.ImageLink = GetFormulationMaterialImageLink(lData)
                lData.Prices = MaterialPrices.MapMaterialPrices(lData, lMat.RndvFmMatPrice.ToList)
                ' Each child gets a back-reference to its owning DTO through MaterialObject. Only
                ' parameters, calculated parameters, components and prices receive it here;
                ' attributes and rolled-up components do not.
                For Each lParam In lData.Parameters
                    lParam.Unit = UnitPropertyHandler.GetTranslatedUnit(lParam.Unit)
                    lParam.MaterialObject = lData
                Next

                For Each lParam In lData.CalculatedParameters
                    lParam.Unit = UnitPropertyHandler.GetTranslatedUnit(lParam.Unit)
                    lParam.MaterialObject = lData
                Next

                For Each lComp In lData.Components
                    lComp.MaterialObject = lData
                Next

                For Each lPrice In lData.Prices
                    lPrice.MaterialObject = lData
                Next

                lResults.Add(lData)
            Next
            Return lResults
        End Function

        ''' <summary>
        ''' Returns the level-0 material with the rest of the flat list linked beneath it and
        ''' quantities calculated. It returns Nothing when no row has Level 0; if several rows do,
        ''' the first in query order is used.
        ''' </summary>
        <BaseLicense()>
        Public Function GetFormulationMaterials(aRequestId As Decimal) As FormulationMaterialDTO Implements IFormulationMaterials.GetFormulationMaterials
            Dim lFlatList As List(Of FormulationMaterialDTO) = GetFormulationMaterialsFlat(aRequestId)
            Dim lTopMat = lFlatList.FirstOrDefault(Function(x) x.Level = 0)

            If lTopMat IsNot Nothing Then
                ' The calculator is started from the top material, so the flat list must be linked
                ' into a tree before the calculation calls run.
                BuildMaterialHierarchy(lTopMat, lFlatList, True)
                With lTopMat.GetQuantityCalculator
                    .CalculateAllMaterialQuantities(lTopMat)
                    .CalculatePriceQuantities(lTopMat)
                    .CalculateParameterQuantities(lTopMat)
                End With
            End If

            Return lTopMat
        End Function

        ''' <summary>
        ''' Loads the source tree, rewrites its request id to the destination and saves it through
        ''' UpdateMaterials. It returns that same object, now carrying the destination id. If the
        ''' source has no level-0 material, nothing is saved and Nothing is returned.
        ''' </summary>
        <BaseLicense()>
        Public Function CopyFormulationMaterial(aSourceRequestId As Decimal, aDestinationRequestId As Decimal) As FormulationMaterialDTO Implements IFormulationMaterials.CopyFormulationMaterial
            Dim lMat = GetFormulationMaterials(aSourceRequestId)
            If lMat IsNot Nothing Then
                UpdateFormulationMaterialRequestId(lMat, aDestinationRequestId)
                UpdateMaterials(aDestinationRequestId, lMat, Nothing)
            End If

            Return lMat
        End Function

#End Region

#Region "Calculations"

        ''' <summary>
        ''' Maps a grid column name to a calculation scope by its prefix, using case-sensitive
        ''' StartsWith. For example, "PriceTotal" gives Prices, "priceTotal" gives All, and blank,
        ''' Nothing or unknown names fall back to All. This method never returns RolledupComponents.
        ''' </summary>
        Public Function DecodeColumnIdentifier(aColumnIdentifier As String) As CalculationsFor Implements IFormulationMaterials.DecodeColumnIdentifier
            If String.IsNullOrEmpty(aColumnIdentifier) OrElse String.IsNullOrWhiteSpace(aColumnIdentifier) Then Return CalculationsFor.All
            Select Case True
                Case aColumnIdentifier.StartsWith("Material") : Return CalculationsFor.All
                Case aColumnIdentifier.StartsWith("CalculatedParameter") : Return CalculationsFor.CalculatedParameters
                Case aColumnIdentifier.StartsWith("Parameter") : Return CalculationsFor.Parameters
                Case aColumnIdentifier.StartsWith("Price") : Return CalculationsFor.Prices
                Case Else : Return CalculationsFor.All
            End Select
        End Function

        ''' <summary>
        ''' Switches off the shared calculator that all calculation methods here use; until
        ''' EnableCalculations is called, ComputeCalculatedParameters returns Nothing.
        ''' </summary>
        Public Sub DisableCalculations() Implements IFormulationMaterials.DisableCalculations
            QuantityCalculator.DisableCalculations()
        End Sub

        Public Sub EnableCalculations() Implements IFormulationMaterials.EnableCalculations
            QuantityCalculator.EnableCalculations()
        End Sub

        ''' <summary>
        ''' Recalculates the request's material tree for the chosen scope and returns only the
        ''' result sets for that scope. Results for materials whose ids are in
        ''' aSkipResultsForMaterials are left out.
        ''' </summary>
        <BaseLicense()>
        Public Function TriggerCalculations(aRequest As RequestFullDTO, Optional aDoCalculationsFor As CalculationsFor = CalculationsFor.All, Optional aIncludeCalculatedParameters As Boolean = True, Optional aSkipResultsForMaterials As List(Of Decimal) = Nothing) As FwbCalculationsResultsDTO Implements IFormulationMaterials.TriggerCalculations
            Dim lResults As New FwbCalculationsResultsDTO
            ' When the request has no FormulaWorkbench, lMaterial is Nothing and is passed on as
            ' such to every step below.
            Dim lMaterial As FormulationMaterialDTO = aRequest.FormulaWorkbench?.FormulationMaterial
            ' Every node gets its calculator before any step runs.
            SetQuantityCalculatorRecursively(lMaterial)

            ' This list is filled by GenerateRolledUpComponentsListIdentifiers and later read when
            ' the rolled-up results are collected. For that reason, both the All and
            ' RolledupComponents branches generate the identifiers before gathering results.
            Dim lRolledupProcessingHelper As New List(Of RolledupComponentsListHelperDTO)

            Select Case aDoCalculationsFor
                ' Material quantities are computed first, followed by rolled-up components,
                ' parameter and price quantities, and then calculated parameters. GetAllResults
                ' then collects every result set in one DTO.
                Case CalculationsFor.All
                    QuantityCalculator.CalculateAllMaterialQuantities(lMaterial)
                    CalculationsHelper.GenerateRolledUpComponentsListIdentifiers(lMaterial, lRolledupProcessingHelper, True)
                    QuantityCalculator.BuildRolledupFormulationComponentList(lMaterial)
                    QuantityCalculator.CalculateParameterQuantities(lMaterial)
                    QuantityCalculator.CalculatePriceQuantities(lMaterial)
                    ComputeCalculatedParameters(aRequest)
                    lResults = CalculationsHelper.GetAllResults(lMaterial, lRolledupProcessingHelper, aSkipResultsForMaterials)
                Case CalculationsFor.Parameters
                    QuantityCalculator.CalculateParameterQuantities(lMaterial)
                    lResults.ParametersResults = CalculationsHelper.GetResultsForParameters(lMaterial, aSkipResultsForMaterials)
                Case CalculationsFor.Prices
                    QuantityCalculator.CalculatePriceQuantities(lMaterial)
                    lResults.PricesResults = CalculationsHelper.GetResultsForPrices(lMaterial, aSkipResultsForMaterials)
                Case CalculationsFor.CalculatedParameters
                    ComputeCalculatedParameters(aRequest)
                    lResults.CalculatedParametersResults = CalculationsHelper.GetResultsForCalculatedParameters(lMaterial, aSkipResultsForMaterials)
                Case CalculationsFor.RolledupComponents
                    CalculationsHelper.GenerateRolledUpComponentsListIdentifiers(lMaterial, lRolledupProcessingHelper, True)
                    QuantityCalculator.BuildRolledupFormulationComponentList(lMaterial)
                    lResults.RolledupComponentsResults = CalculationsHelper.GetResultsForRolledupComponents(lMaterial, lRolledupProcessingHelper, aSkipResultsForMaterials)
            End Select
            ' Unless the caller passes False, calculated parameters are recomputed after a partial
            ' run. All and CalculatedParameters are excluded because they already computed them.
            ' For example, Prices with the default fills both PricesResults and
            ' CalculatedParametersResults.
            If aIncludeCalculatedParameters AndAlso aDoCalculationsFor <> CalculationsFor.All AndAlso aDoCalculationsFor <> CalculationsFor.CalculatedParameters Then
                ComputeCalculatedParameters(aRequest)
                lResults.CalculatedParametersResults = CalculationsHelper.GetResultsForCalculatedParameters(lMaterial, aSkipResultsForMaterials)
            End If

            Return lResults
        End Function

        ''' <summary>
        ''' Evaluates the calculated parameters of the whole tree and returns their results. It
        ''' returns Nothing when the request or material is missing or calculations are disabled.
        ''' </summary>
        Public Function ComputeCalculatedParameters(aRequest As RequestFullDTO) As List(Of FwbCalculationResultDTO) Implements IFormulationMaterials.ComputeCalculatedParameters
            Dim lFormulationMaterial = aRequest?.FormulaWorkbench?.FormulationMaterial
            If aRequest IsNot Nothing AndAlso lFormulationMaterial IsNot Nothing AndAlso QuantityCalculator.CalculationsEnabled Then
                ' Formulas come from the first grid layout of type DefaultComponent. If there is
                ' no such layout, Nothing is passed to SyncCalculationFormulas.
                Dim lFormulas = aRequest.FormulaWorkbench.FormulationGridLayouts?.FirstOrDefault(Function(aLy) aLy.LayoutType = LayoutType.DefaultComponent)?.DefaultCalculationFormulas
                ' Formulas are synced onto the materials before evaluation, so the evaluation step
                ' sees the layout's current formula set.
                SyncCalculationFormulas(lFormulationMaterial, lFormulas?.ToList)
                EvaluateCalculations(lFormulationMaterial, aRequest)
                Return CalculationsHelper.GetResultsForCalculatedParameters(lFormulationMaterial, Nothing)
            End If
            Return Nothing
        End Function
#End Region

#Region "Unique Ids Overloads"

        ''' <summary>
        ''' Draws one new id from the sequence generator for the RndvFmMat entity type.
        ''' </summary>
        <BaseLicense()>
        Public Function GetFormulationMaterialUniqueID() As Decimal Implements IFormulationMaterials.GetFormulationMaterialUniqueID
            Return SequenceGenerator.GetSequence(Of RndvFmMat)()
        End Function

        ''' <summary>
        ''' Draws aCount ids from the same RndvFmMat sequence in one call.
        ''' </summary>
        <BaseLicense()>
        Public Function GetFormulationMaterialUniqueIDs(aCount As Integer) As List(Of Decimal) Implements IFormulationMaterials.GetFormulationMaterialUniqueIDs
            Return SequenceGenerator.GetSequenceList(Of RndvFmMat)(aCount)
        End Function

        ''' <summary>
        ''' Returns the plant location type value held by MaterialPrices.
        ''' </summary>
        <BaseLicense()>
        Public Function GetPlantLocationTypeID() As Decimal Implements IFormulationMaterials.GetPlantLocationTypeID
            Return MaterialPrices.PlantLoType
        End Function
#End Region

    End Class
End Namespace

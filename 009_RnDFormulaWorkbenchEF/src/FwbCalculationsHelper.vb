' Turns a formulation material tree into flat result lists for quantities, calculated parameters,
' parameters, prices and rolledup components. For rolledup components it also works out which ones
' must be added, updated or removed. GetAllResults runs five separate recursive walks over the
' same tree, and each walk skips a listed material together with its whole subtree. The
' rolledup-component walk compares each material's current components against a reference list
' keyed by MaterialUniqueID, the kind of list GenerateRolledUpComponentsListIdentifiers builds.
' SetLowerLevelsComponents orders a material's flat component list so each child follows its
' parent, making at most MaxComponentLevels passes.
Imports RnD.Model.EF

Public Class FwbCalculationsHelper
    ''' <summary>
    ''' Limits how many attachment passes SetLowerLevelsComponents makes; a component whose parent
    ''' is still not placed after the fifth pass is left out of the generated identifier list.
    ''' </summary>
    Public Const MaxComponentLevels = 5

#Region "Results"
    ''' <summary>
    ''' Get results for all modules for selected material and its children
    ''' </summary>
    ''' <param name="aReferenceRolledupComponentsList">rolledup components</param>
    ''' <param name="aSkipForMaterials">list of material ids (for calculated parameters), that results should not be evaluated</param>
    Function GetAllResults(aMaterial As RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO,
                           aReferenceRolledupComponentsList As List(Of RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsListHelperDTO),
                           Optional aSkipForMaterials As List(Of Decimal) = Nothing) As RnD.BusinessLayer.Interfaces.FwbCalculationsResultsDTO

        ' Each list comes from its own full walk of the tree, so a material in aSkipForMaterials
        ' is missing from every list, along with all of its descendants. The reference list only
        ' affects RolledupComponentsResults; passing Nothing for it leaves that list empty while
        ' the other four are still filled.
        Return New RnD.BusinessLayer.Interfaces.FwbCalculationsResultsDTO() With
        {
            .MaterialsResults = GetResultsForMaterial(aMaterial, aSkipForMaterials),
            .CalculatedParametersResults = GetResultsForCalculatedParameters(aMaterial, aSkipForMaterials),
            .ParametersResults = GetResultsForParameters(aMaterial, aSkipForMaterials),
            .PricesResults = GetResultsForPrices(aMaterial, aSkipForMaterials),
            .RolledupComponentsResults = GetResultsForRolledupComponents(aMaterial, aReferenceRolledupComponentsList, aSkipForMaterials)
        }
    End Function

    ''' <summary>
    ''' Get results for quantities for selected material and its children
    ''' </summary>
    ''' <param name="aSkipForMaterials">list of material ids (for calculated parameters), that results should not be evaluated</param>
    Function GetResultsForMaterial(aMaterial As RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO, Optional aSkipForMaterials As List(Of Decimal) = Nothing) As List(Of RnD.BusinessLayer.Interfaces.FormulationMaterialCalculationResultDTO)
        ' The skip test runs before any child is visited, so listing one material id removes its
        ' entire subtree, not just that node. A Nothing skip list skips nothing, and a Nothing
        ' material yields an empty list rather than an error.
        If aMaterial Is Nothing OrElse (aSkipForMaterials IsNot Nothing AndAlso aSkipForMaterials.Any(Function(id) id = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID)) Then
            Return New List(Of RnD.BusinessLayer.Interfaces.FormulationMaterialCalculationResultDTO)
        End If

        Dim lResults As New List(Of RnD.BusinessLayer.Interfaces.FormulationMaterialCalculationResultDTO)
        ' One quantity row per material, copying the header's five quantity fields as they stand;
        ' nothing is recalculated here.
        Dim lQuantityResult As New RnD.BusinessLayer.Interfaces.FormulationMaterialCalculationResultDTO() With
            {
                .MaterialUniqueID = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID,
                .Quantity = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).Quantity,
                .RelativeQuantity = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).RelativeQuantity,
                .RolledupQuantity = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).RolledupQuantity,
                .RescaledQuantity = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).RescaledQuantity
                }
        lResults.Add(lQuantityResult)

        ' Rows are appended depth-first with each parent before its children: for root A with
        ' children B (which has child C) and D, the order is A, B, C, D; skipping B gives A, D.
        If aMaterial.Children IsNot Nothing AndAlso aMaterial.Children.Any Then
            For Each lChild In aMaterial.Children
                lResults.AddRange(GetResultsForMaterial(lChild, aSkipForMaterials))
            Next
        End If

        Return lResults
    End Function

    ''' <summary>
    ''' Gets result List(FwbCalculationResults) for CalculatedParameters for selected material and it's children(recursive)
    ''' </summary>
    ''' <param name="aSkipForMaterials">list of material ids (for calculated parameters), that results should not be evaluated</param>
    Function GetResultsForCalculatedParameters(aMaterial As RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO, Optional aSkipForMaterials As List(Of Decimal) = Nothing) As List(Of Common.Model.FwbCalculationResultDTO)
        ' Same pruning rule as the quantity walk: a skipped material adds nothing, and its
        ' children are never visited.
        If aMaterial Is Nothing OrElse (aSkipForMaterials IsNot Nothing AndAlso aSkipForMaterials.Any(Function(id) id = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID)) Then
            Return New List(Of RnD.Common.Model.FwbCalculationResultDTO)
        End If

        Dim lResults As New List(Of RnD.Common.Model.FwbCalculationResultDTO)

        'calculated parameters results
        If aMaterial.CalculatedParameters IsNot Nothing AndAlso aMaterial.CalculatedParameters.Any Then
            ' One row per calculated parameter, each stamped with the owning material's id, so a
            ' material with three calculated parameters adds three rows that share one
            ' MaterialUniqueID. A material with none adds no row, but its children are still
            ' walked.
            lResults.AddRange(aMaterial.CalculatedParameters.Select(Function(lCalcParam) New Common.Model.FwbCalculationResultDTO() With
                {
                    .MaterialUniqueID = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID,
                    .ParameterID = CType(lCalcParam, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationParameterHeaderDTO).ParameterID,
                    .Quantity = CType(lCalcParam, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationParameterHeaderDTO).Quantity,
                    .ValueS = lCalcParam.ValueS
                    }))
        End If

        ' The children's rows follow the parent's rows, giving the same depth-first order as the
        ' quantity walk.
        If aMaterial.Children IsNot Nothing AndAlso aMaterial.Children.Any Then
            For Each lChild In aMaterial.Children
                lResults.AddRange(GetResultsForCalculatedParameters(lChild, aSkipForMaterials))
            Next
        End If

        Return lResults
    End Function

    ''' <summary>
    ''' Get results for Parameters for selected material and its children
    ''' </summary>
    ''' <param name="aSkipForMaterials">list of material ids (for calculated parameters), that results should not be evaluated</param>
    Function GetResultsForParameters(aMaterial As RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO, Optional aSkipForMaterials As List(Of Decimal) = Nothing) As List(Of RnD.BusinessLayer.Interfaces.FormulationParameterCalculationResultDTO)
        If aMaterial Is Nothing OrElse (aSkipForMaterials IsNot Nothing AndAlso aSkipForMaterials.Any(Function(id) id = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID)) Then
            Return New List(Of RnD.BusinessLayer.Interfaces.FormulationParameterCalculationResultDTO)
        End If

        Dim lResults As New List(Of RnD.BusinessLayer.Interfaces.FormulationParameterCalculationResultDTO)

        'parameters results
        If aMaterial.Parameters IsNot Nothing AndAlso aMaterial.Parameters.Any Then
            ' Header is copied from the parameter itself, while the three values come from the
            ' header fields ContributedQuantity, ResolvedQuantity and RolledupQuantity, renamed
            ' here to ...Value.
            lResults.AddRange(aMaterial.Parameters.Select(Function(lParameter) New RnD.BusinessLayer.Interfaces.FormulationParameterCalculationResultDTO() With
                {
                    .MaterialUniqueID = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID,
                    .ParameterID = CType(lParameter, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationParameterHeaderDTO).ParameterID,
                    .Header = lParameter.Header,
                    .ContributedValue = CType(lParameter, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationParameterHeaderDTO).ContributedQuantity,
                    .ResolvedValue = CType(lParameter, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationParameterHeaderDTO).ResolvedQuantity,
                    .RolledupValue = CType(lParameter, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationParameterHeaderDTO).RolledupQuantity
                    }))
        End If

        If aMaterial.Children IsNot Nothing AndAlso aMaterial.Children.Any Then
            For Each lChild In aMaterial.Children
                lResults.AddRange(GetResultsForParameters(lChild, aSkipForMaterials))
            Next
        End If

        Return lResults
    End Function

    ''' <summary>
    ''' Get results for Prices for selected material and its children
    ''' </summary>
    ''' <param name="aSkipForMaterials">list of material ids (for calculated parameters), that results should not be evaluated</param>
    Function GetResultsForPrices(aMaterial As RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO, Optional aSkipForMaterials As List(Of Decimal) = Nothing) As List(Of RnD.BusinessLayer.Interfaces.FormulationPriceCalculationResultDTO)
        If aMaterial Is Nothing OrElse (aSkipForMaterials IsNot Nothing AndAlso aSkipForMaterials.Any(Function(id) id = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID)) Then
            Return New List(Of RnD.BusinessLayer.Interfaces.FormulationPriceCalculationResultDTO)
        End If

        Dim lResults As New List(Of RnD.BusinessLayer.Interfaces.FormulationPriceCalculationResultDTO)

        'prices results
        If aMaterial.Prices IsNot Nothing AndAlso aMaterial.Prices.Any Then
            ' One row per price entry, so several price types or plants on the same material
            ' become separate rows, all carrying that material's id.
            lResults.AddRange(aMaterial.Prices.Select(Function(lPrice) New RnD.BusinessLayer.Interfaces.FormulationPriceCalculationResultDTO() With
                {
                    .MaterialUniqueID = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID,
                    .PriceType = CType(lPrice, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationPriceValuesDTO).PriceType,
                    .PlantLO = CType(lPrice, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationPriceValuesDTO).PlantLO,
                    .IsDynamic = lPrice.IsDynamic,
                    .DynamicPlant = lPrice.DynamicPlant,
                    .ContributedPrice = CType(lPrice, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationPriceValuesDTO).ContributedPrice,
                    .ResolvedPrice = CType(lPrice, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationPriceValuesDTO).ResolvedPrice,
                    .RolledupPrice = CType(lPrice, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationPriceValuesDTO).RolledupPrice
                     }))
        End If

        If aMaterial.Children IsNot Nothing AndAlso aMaterial.Children.Any Then
            For Each lChild In aMaterial.Children
                lResults.AddRange(GetResultsForPrices(lChild, aSkipForMaterials))
            Next
        End If

        Return lResults
    End Function

    ''' <summary>
    ''' Get results for Rolledup Components for selected material and its children
    ''' </summary>
    ''' <param name="aReferenceRolledupComponentsList">rolledup components</param>
    ''' <param name="aSkipForMaterials">list of material ids (for calculated parameters), that results should not be evaluated</param>
    Function GetResultsForRolledupComponents(aMaterial As RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO, aReferenceRolledupComponentsList As List(Of RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsListHelperDTO), Optional aSkipForMaterials As List(Of Decimal) = Nothing) As List(Of RnD.BusinessLayer.Interfaces.FormulationRolledupComponentCalculationResultDTO)
        ' A Nothing reference list makes the walk return empty already at the root, so no material
        ' in the tree gets a rolledup-component result; the other four walks have no such
        ' dependency.
        If aMaterial Is Nothing OrElse aReferenceRolledupComponentsList Is Nothing OrElse (aSkipForMaterials IsNot Nothing AndAlso aSkipForMaterials.Any(Function(id) id = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID)) Then
            Return New List(Of RnD.BusinessLayer.Interfaces.FormulationRolledupComponentCalculationResultDTO)
        End If

        Dim lResults As New List(Of RnD.BusinessLayer.Interfaces.FormulationRolledupComponentCalculationResultDTO)

        ' The stored state for this material, found by MaterialUniqueID. Nothing means the
        ' reference list has no entry for it, which GenerateRolledUpComponentsListIdentifiers
        ' produces for a material that had no rolledup components.
        Dim lRolledupComponents As RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsListHelperDTO = aReferenceRolledupComponentsList.FirstOrDefault(Function(x) x.MaterialUniqueID = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID)
        ' Built for every material, but kept only if it ends up carrying at least one change; see
        ' the check after the branches.
        Dim lMaterialRolledupComponentsResult As New RnD.BusinessLayer.Interfaces.FormulationRolledupComponentCalculationResultDTO() With {.MaterialUniqueID = CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID}

        ' Four cases follow: current and stored components both present gives a diff; only current
        ' gives add-all; only stored gives RemoveEverything; neither gives no entry.
        If aMaterial.RolledupComponents IsNot Nothing AndAlso aMaterial.RolledupComponents.Any Then
            If lRolledupComponents IsNot Nothing Then
                'for every rolledup component - set rolledupcomponent data for Id if it exists, otherwise set new rolledupcomponent
                Dim lRolledupComponentsForMultipleModels As List(Of RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsIdentifierWithValueDTO) = lRolledupComponents.RolledupComponents
                ' Holds every HierarchyIdentifier found among the current components, so stored
                ' entries that are absent from it can be marked for removal after the loop.
                Dim lAlreadyProcessedHierarchyIdentifiers As New List(Of String)

                'generate rolledup components list identifiers to compare resolved components with rolledup one (zero level will be found first, so use only first item as it holds all entries of list)
                Dim lRolledupComponentsWithIdentifers As New List(Of RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsListHelperDTO)
                ' Rebuilds identifiers for this material only (aGoRecursively False) into a fresh
                ' list. The outer check ensures the material has rolledup components, so exactly
                ' one entry is added and First below always finds it.
                GenerateRolledUpComponentsListIdentifiers(aMaterial, lRolledupComponentsWithIdentifers, False)
                Dim lResolvedIdentifiers As List(Of RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsIdentifierWithValueDTO) = lRolledupComponentsWithIdentifers.First().RolledupComponents
                For Each lResolvedRolledupComponent In lResolvedIdentifiers
                    ' Current and stored components are paired by HierarchyIdentifier, not by
                    ' Identifier, so a pair may have different Identifiers; that is why the stored
                    ' one is reported separately as OldIdentifier.
                    Dim lFoundOldRolledupComponent As RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsIdentifierWithValueDTO = lRolledupComponentsForMultipleModels.FirstOrDefault(Function(lOldRC) lOldRC.HierarchyIdentifier.Equals(lResolvedRolledupComponent.HierarchyIdentifier))
                    If lFoundOldRolledupComponent IsNot Nothing Then
                        'OLD ROLLEDUP COMPONENT FOUND: get old rolledup component identifier and updated quantities to save response
                        lMaterialRolledupComponentsResult.ToUpdate.Add(New RnD.BusinessLayer.Interfaces.RolledupComponentCalculationResultDTO() With
                            {
                                 .ID = CType(lResolvedRolledupComponent.Data, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationComponentHeaderDTO).ID.Value,
                                 .RolledupQuantity = lResolvedRolledupComponent.Data.RolledupQuantity,
                                 .Identifier = CType(lResolvedRolledupComponent.Data, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationComponentHeaderDTO).Identifier,
                                 .ParentIdentifier = CType(lResolvedRolledupComponent.Data, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationComponentHeaderDTO).ParentIdentifier,
                                 .OldIdentifier = CType(lFoundOldRolledupComponent.Data, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationComponentHeaderDTO).Identifier
                            })
                    Else
                        'NEW ROLLEDUP COMPONENT: create new rolledup component
                        lMaterialRolledupComponentsResult.ToAdd.Add(lResolvedRolledupComponent.Data)
                    End If

                    lAlreadyProcessedHierarchyIdentifiers.Add(lResolvedRolledupComponent.HierarchyIdentifier)
                Next

                'get not processed (old) rolledup components
                lMaterialRolledupComponentsResult.ToRemove = lRolledupComponentsForMultipleModels.Where(Function(lOldRC) Not lAlreadyProcessedHierarchyIdentifiers.Any(Function(x) x = lOldRC.HierarchyIdentifier)).Select(Function(lOldRC) CType(lOldRC.Data, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationComponentHeaderDTO).Identifier).ToList
            Else
                'all rolledup components should be added
                For Each lRC In aMaterial.RolledupComponents
                    lMaterialRolledupComponentsResult.ToAdd.Add(lRC)
                Next
            End If
        Else
            'if rolledup components list should be empty - let's drop everything if old rolledup components exists
            If lRolledupComponents IsNot Nothing Then
                ' Stored components exist but the material now has none, so one flag stands in for
                ' listing each of them in ToRemove.
                lMaterialRolledupComponentsResult.RemoveEverything = True
            End If
        End If

        ' A material with nothing to change, including one with neither current nor stored
        ' components, adds no entry, so the result holds only materials that need a write.
        If lMaterialRolledupComponentsResult.ToAdd.Any OrElse lMaterialRolledupComponentsResult.ToRemove.Any OrElse lMaterialRolledupComponentsResult.ToUpdate.Any OrElse lMaterialRolledupComponentsResult.RemoveEverything Then
            lResults.Add(lMaterialRolledupComponentsResult)
        End If

        'go recursively
        If aMaterial.Children IsNot Nothing AndAlso aMaterial.Children.Any Then
            For Each lChild In aMaterial.Children
                ' Like the other result walks, this one passes the skip list on to each child,
                ' and it also passes the reference list.
                lResults.AddRange(GetResultsForRolledupComponents(lChild, aReferenceRolledupComponentsList, aSkipForMaterials))
            Next
        End If

        Return lResults
    End Function

    ''' <summary>
    ''' Set RolledupComponents list properties (FwbRolledupComponentsListHelper)
    ''' </summary>
    ''' <param name="aMaterial">formulation material</param>
    ''' <param name="aReferenceRolledupComponentsList">list with list identifiers (should be provided to generate structure, and contain all of the data after the call of this function)</param>
    ''' <param name="aGoRecursively">when set to True (by default), function will try to set all of the material children</param>
    Sub GenerateRolledUpComponentsListIdentifiers(aMaterial As RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO, ByRef aReferenceRolledupComponentsList As List(Of RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsListHelperDTO), Optional aGoRecursively As Boolean = True)
        ' Because the list is passed ByRef, a Nothing list is replaced by a new one that the
        ' caller then receives. A list passed in is only appended to, so existing entries stay and
        ' a repeated call adds further entries for the same materials.
        If aReferenceRolledupComponentsList Is Nothing Then
            aReferenceRolledupComponentsList = New List(Of RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsListHelperDTO)
        End If

        If aMaterial IsNot Nothing Then
            'generate identifiers
            If aMaterial.RolledupComponents IsNot Nothing AndAlso aMaterial.RolledupComponents.Any Then
                'get filled identifiers
                'for every material - generate component level list
                Dim lRolledupComponents As List(Of RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsIdentifierWithValueDTO)
                lRolledupComponents = New List(Of RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsIdentifierWithValueDTO)

                'first level (parentless) components
                Dim lHigherLevelComponents As New List(Of RnD.BusinessLayer.Interfaces.FWB.Model.FormulationRolledupComponentDTO)
                ' Components with no ParentIdentifier start the identifier list in their original
                ' order; all others wait in the pending list until their parent has been placed.
                For Each lFoundRolledupComponet In aMaterial.RolledupComponents
                    If CType(lFoundRolledupComponet, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationComponentHeaderDTO).ParentIdentifier Is Nothing Then
                        lRolledupComponents.Add(New RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsIdentifierWithValueDTO() With {
                                           .Data = lFoundRolledupComponet
                                           })
                    Else
                        lHigherLevelComponents.Add(lFoundRolledupComponet)
                    End If
                Next

                ' The pending list is passed on as the same object and is emptied in place as
                ' components are attached; anything still left in it afterwards is not added to
                ' the identifiers.
                SetLowerLevelsComponents(lHigherLevelComponents, lRolledupComponents, 1)

                'and then - add (up to five levels of) data in main levels
                aReferenceRolledupComponentsList.Add(New RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsListHelperDTO(CType(aMaterial, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialHeaderDTO).MaterialUniqueID) With
                                                         {
                                                         .RolledupComponents = lRolledupComponents
                                                         })
            End If

            'go recursively
            If aGoRecursively AndAlso aMaterial.Children IsNot Nothing AndAlso aMaterial.Children.Any Then
                For Each lChild In aMaterial.Children
                    ' The recursive call uses the default aGoRecursively of True, so the whole
                    ' subtree below this child is processed too.
                    GenerateRolledUpComponentsListIdentifiers(lChild, aReferenceRolledupComponentsList)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Places pending components into the flat identifier list under their parents, one pass per
    ''' call. It recurses with the next level number until nothing is pending or the level reaches
    ''' MaxComponentLevels.
    ''' </summary>
    Private Sub SetLowerLevelsComponents(aLowerLevelComponents As List(Of RnD.BusinessLayer.Interfaces.FWB.Model.FormulationRolledupComponentDTO), aRolledupComponentsIdentifiers As List(Of RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsIdentifierWithValueDTO), Optional aCurrentLevel As Integer = 1)
        Dim lLowerLevelComponents = aLowerLevelComponents 'higher level is added to ChidrenIdentifiers then lower one is removed until empty LowerLevelComponents is reached
        Dim lCurrentLevel = aCurrentLevel

        'add components on higher levels
        For i = lLowerLevelComponents.Count - 1 To 0 Step -1
            ' The parent is searched for in the growing list, so a component whose parent was
            ' attached earlier in this same pass is placed at once; otherwise it waits for a later
            ' pass. If identifiers repeat, FindIndex takes the first match.
            Dim lFoundRollupIndex As Int32 = aRolledupComponentsIdentifiers.FindIndex(Function(x) x.Data.Identifier = lLowerLevelComponents(i).ParentIdentifier)

            If lFoundRollupIndex >= 0 Then
                ' The link goes both ways: the new wrapper points to its parent wrapper, and the
                ' next step adds it to that parent's ChildrenObjects.
                Dim lRolledupComponentsIdentifier As New RnD.BusinessLayer.Interfaces.FWB.Model.RolledupComponentsIdentifierWithValueDTO() With
                {
                .Data = lLowerLevelComponents(i),
                .ParentObject = aRolledupComponentsIdentifiers.ElementAt(lFoundRollupIndex)
            }

                aRolledupComponentsIdentifiers.ElementAt(lFoundRollupIndex).ChildrenObjects.Add(lRolledupComponentsIdentifier)
                aRolledupComponentsIdentifiers.Insert(lFoundRollupIndex + 1, lRolledupComponentsIdentifier)

                lLowerLevelComponents.RemoveAt(i)
            End If
        Next

        ' Trace: P has no parent, and pending is [C under P, G under C]. Pass 1 visits G first and
        ' finds no C yet, then attaches C, giving [P, C]. Pass 2 attaches G, giving [P, C, G];
        ' pending is now empty, so the recursion stops. A component whose parent never appears
        ' stays pending and is left out after pass 5.
        If lCurrentLevel <> MaxComponentLevels AndAlso lLowerLevelComponents.Any Then
            SetLowerLevelsComponents(lLowerLevelComponents, aRolledupComponentsIdentifiers, lCurrentLevel + 1)
        End If
    End Sub
#End Region
End Class

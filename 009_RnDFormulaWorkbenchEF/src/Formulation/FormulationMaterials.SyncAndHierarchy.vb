' Keeps a formulation's material tree consistent. It copies parameter quantities, material
' attributes and prices between nodes that share a material value, links flat material lists into
' parent/child trees and picks a BOM for a specification. It also renumbers child order values in
' steps of ten. New materials and intermediate levels from a BOM explosion are loaded,
' synchronized against the existing hierarchy, attached under a parent and then recalculated.
' QuantityCalculator is shared state: these routines suspend it while the tree changes and resume
' it afterwards, so each suspend call here is paired with a resume call.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.BOM
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Compositions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.FormulaEvaluator.Interfaces
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.FormulaWorkbench.EF.Model
Imports RnD.Model.EF
Imports RnD.Models.Composition

Namespace Formulation
Partial Public Class FormulationMaterials
    Inherits FWBBusinessObject
    Implements IFormulationMaterials

    ''' <summary>
    ''' Walks the reference tree depth-first. Each node whose MaterialValue equals the target's
    ''' pushes its values onto the target, unless it is the target itself (same MaterialUniqueID).
    ''' Only entries that already exist on the target are overwritten; nothing is added. Parameters
    ''' match on ID and header, attributes only of MATERIAL_ATTRIBUTE_TYPE, and prices on type,
    ''' plant and dynamic flag.
    ''' </summary>
    Public Sub SynchronizeMaterialDefinitions(aReferenceMaterial As FormulationMaterialDTO, aMaterialToSynchronize As FormulationMaterialDTO, aFormulationBomHeader As FormulationBomHeaderDTO) Implements IFormulationMaterials.SynchronizeMaterialDefinitions
        If aReferenceMaterial.MaterialValue = aMaterialToSynchronize.MaterialValue AndAlso aReferenceMaterial.MaterialUniqueID <> aMaterialToSynchronize.MaterialUniqueID Then
            If aReferenceMaterial.Parameters IsNot Nothing AndAlso aReferenceMaterial.Parameters.Count > 0 Then
                For Each referenceParameter In aReferenceMaterial.Parameters
                    Dim materialParameter = FindParameter(aMaterialToSynchronize.Parameters, referenceParameter.ParameterID, referenceParameter.Header)
                    If materialParameter IsNot Nothing Then
                        materialParameter.Quantity = referenceParameter.Quantity
                    End If
                Next
            End If

            If aReferenceMaterial.Attributes IsNot Nothing AndAlso aReferenceMaterial.Attributes.Count > 0 Then
                For Each referenceAttribute In aReferenceMaterial.Attributes.Where(Function(a) a.Type = MATERIAL_ATTRIBUTE_TYPE)
                    Dim materialAttribute = FindAttribute(aMaterialToSynchronize.Attributes, referenceAttribute.AttributeId, MATERIAL_ATTRIBUTE_TYPE)
                    If materialAttribute IsNot Nothing Then
                        materialAttribute.OriginalValue = referenceAttribute.OriginalValue
                        materialAttribute.Value = referenceAttribute.Value
                    End If
                Next
            End If

            If aReferenceMaterial.Prices IsNot Nothing AndAlso aReferenceMaterial.Prices.Count > 0 Then
                For Each referencePrice In aReferenceMaterial.Prices
                    ' With no BOM header, -1 is passed as the location to FindPrice.
                    Dim materialPriceValues = FindPrice(aMaterialToSynchronize.Prices, referencePrice.PriceType, referencePrice.PlantLO, referencePrice.IsDynamic, If(aFormulationBomHeader Is Nothing, -1D, aFormulationBomHeader.Location))
                    If materialPriceValues IsNot Nothing Then
                        materialPriceValues.Price = referencePrice.Price
                    End If
                Next
            End If

        End If

        ' Children are searched whether or not this node matched, so a match anywhere in the
        ' reference subtree is applied.
        If aReferenceMaterial.Children IsNot Nothing AndAlso aReferenceMaterial.Children.Count > 0 Then
            For Each childMaterial In aReferenceMaterial.Children
                SynchronizeMaterialDefinitions(childMaterial, aMaterialToSynchronize, aFormulationBomHeader)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Consumes aMaterials as it goes. Each node takes its children from the remaining list, and
    ''' they are removed before recursing, so a material is claimed by the first parent that reaches
    ''' it. For example, with A at the top and B and C as candidates of A, both are removed before
    ''' B's own children are looked up.
    ''' </summary>
    Public Sub BuildMaterialHierarchy(aParentMaterial As FormulationMaterialDTO, aMaterials As List(Of FormulationMaterialDTO), Optional aSetStatus As Boolean = True) Implements IFormulationMaterials.BuildMaterialHierarchy

        aParentMaterial.Children = GetChildMaterials(aParentMaterial, aMaterials).ToList()
        For Each childMaterial In aParentMaterial.Children
            'make sure we do not assign child materials to multiple parents
            aMaterials.Remove(childMaterial)
        Next
        ' Each node is bound to the shared calculator before the specification status is set and
        ' children are attached.
        aParentMaterial.SetQuantityCalculator(QuantityCalculator)
        ' Each recursion level suspends once here and resumes once after its children are built,
        ' keeping the calls paired.
        QuantityCalculator.SuspendCalculations()
        If aSetStatus Then
            SetSpecificationStatus(aParentMaterial)
        End If
        For Each childMaterial In aParentMaterial.Children
            childMaterial.Parent = aParentMaterial
            BuildMaterialHierarchy(childMaterial, aMaterials, aSetStatus)
        Next
        QuantityCalculator.ResumeCalculations()

    End Sub

    ''' <summary>
    ''' Returns Nothing when the specification has no BOMs or none with location, alternative and
    ''' usage all filled. Otherwise it prefers the lowest Alternative at the formulation's location,
    ''' then the first eligible BOM in source order.
    ''' </summary>
    Public Function TryGetBomHeaderForSpec(aSpecification As RndvSp, aFormulationBomHeader As FormulationBomHeaderDTO) As BillOfMaterialHeaderDTO Implements IFormulationMaterials.TryGetBomHeaderForSpec
        Dim specBoms = Specification.GetSpecificationInfoFieldsOfTypeBoMLazy(aSpecification.SP_VALUE, aSpecification.SP_VERSION).ToList()

        Dim foundBomHeader As BillOfMaterialHeaderDTO
        If specBoms.Count > 0 Then
            ' Filtering out BOMs with empty fields matters because GetFormulationBomHeader reads
            ' .Value on all three of these fields.
            Dim eligibleBoms As IEnumerable(Of BillOfMaterialFullDTO) = specBoms.Where(Function(x) x.Location.HasValue AndAlso x.Alternative.HasValue AndAlso x.BomUsage.HasValue)
            If aFormulationBomHeader IsNot Nothing Then 'search for a bom with same location
                Dim locatedBoms As IEnumerable(Of BillOfMaterialFullDTO) = eligibleBoms.Where(Function(x) x.Location = aFormulationBomHeader.Location)
                Dim boms As BillOfMaterialFullDTO = locatedBoms.OrderBy(Function(x) x.Alternative).FirstOrDefault()
                If boms IsNot Nothing Then
                    foundBomHeader = boms
                Else 'Otherwise make sure you return a bom, even if you need to return it from a different location
                    ' For example, if the formulation's location is 1000 and eligible BOMs exist
                    ' only at 2000, the first of those is returned.
                    foundBomHeader = eligibleBoms.FirstOrDefault()
                End If
            Else
                foundBomHeader = eligibleBoms.FirstOrDefault()
            End If
        Else
            foundBomHeader = Nothing
        End If
        Return foundBomHeader
    End Function

    ''' <summary>
    ''' Alternative, BomUsage and Location must have values, or .Value throws
    ''' InvalidOperationException. Headers from TryGetBomHeaderForSpec meet this rule.
    ''' </summary>
    Public Function GetFormulationBomHeader(aRequestId As Decimal, aBomHeader As BillOfMaterialHeaderDTO) As FormulationBomHeaderDTO Implements IFormulationMaterials.GetFormulationBomHeader
        Return New FormulationBomHeaderDTO With {
                .Request = aRequestId,
                .Alternative = aBomHeader.Alternative.Value,
                .BomUsage = aBomHeader.BomUsage.Value,
                .Location = aBomHeader.Location.Value
            }
    End Function

    Public Sub ResequenceOrder(aMaterial As FormulationMaterialDTO) Implements IFormulationMaterials.ResequenceOrder
        ' A root material (no parent ID) is forced to order 0 before its subtree is renumbered.
        If aMaterial.ParentUniqueId = 0 Then
            aMaterial.Order = 0
        End If
        ResequenceOrderRecursively(aMaterial)
    End Sub

    ''' <summary>
    ''' Sorts each child list by its current Order and renumbers it 10, 20, 30 and so on, at every
    ''' depth. For example, orders 5, 40, 15 become 10, 30, 20. Children must be non-null at each
    ''' level. List.Sort is not stable, so children with equal Order may swap.
    ''' </summary>
    Private Sub ResequenceOrderRecursively(aMaterial As FormulationMaterialDTO)
        aMaterial.Children.Sort(Function(x, y) x.Order.CompareTo(y.Order))
        Dim newOrder = 10

        For Each child In aMaterial.Children
            child.Order = newOrder
            ResequenceOrderRecursively(child)

            newOrder = newOrder + 10
        Next
    End Sub

    ''' <summary>
    ''' Passing -1 as the parent makes the new material the whole hierarchy. Any other ID attaches
    ''' it under that node.
    ''' </summary>
    Private Sub LoadDataForNewMaterialDoCalculations(aRequest As RequestFullDTO, aNewMaterial As FormulationMaterialDTO, Optional aParentMaterialId As Decimal = -1, Optional aExplosionItem As BillOfMaterialExplosionItemDTO = Nothing)
        Dim layout = If(aRequest.FormulaWorkbench.FormulationGridLayouts IsNot Nothing, aRequest.FormulaWorkbench.FormulationGridLayouts.FirstOrDefault(Function(x) x.LayoutType = LayoutType.Material), Nothing)
        Dim bomHeader = aRequest.FormulaWorkbench.FormulationBomHeader
        Dim materialHierarchy = aRequest.FormulaWorkbench.FormulationMaterial

        ' Calculations stay suspended while data is loaded and the tree is rewired, then run once
        ' at the end.
        QuantityCalculator.SuspendCalculations()

        LoadAllData(aNewMaterial, layout, bomHeader, aExplosionItem, Nothing)

        Dim parentMaterial As FormulationMaterialDTO = Nothing
        ' The parent lookup and value synchronization happen only when the existing root has a
        ' positive ID and a positive parent ID was given.
        If materialHierarchy IsNot Nothing AndAlso materialHierarchy.MaterialUniqueID > 0 AndAlso aParentMaterialId > 0 Then
            parentMaterial = GetMaterialById(materialHierarchy, aParentMaterialId)
            SynchronizeMaterialsHierarchy(materialHierarchy, aNewMaterial, bomHeader)
        End If

        ' If no parent was found, the new material gets root values (order 0, level 0) even when
        ' it is later attached by ID.
        SetNewMaterialProperties(aNewMaterial, parentMaterial)

        If aParentMaterialId = -1 Then
            materialHierarchy = aNewMaterial
        Else
            AttachMaterialToAnother(materialHierarchy, aNewMaterial, aParentMaterialId)
        End If

        ' Every node in the resulting tree is pointed at the shared calculator before calculations
        ' resume.
        SetQuantityCalculatorRecursively(materialHierarchy)

        QuantityCalculator.ResumeCalculations()

        aRequest.FormulaWorkbench.FormulationMaterial = materialHierarchy

        TriggerCalculations(aRequest, CalculationsFor.Independent, True, Nothing)
    End Sub

    ''' <summary>
    ''' Depth-first search that returns the first node with a matching ID, or Nothing if none
    ''' matches.
    ''' </summary>
    Private Function GetMaterialById(aFormulationMaterial As FormulationMaterialDTO, aId As Decimal) As FormulationMaterialDTO
        If aFormulationMaterial.MaterialUniqueID = aId Then
            Return aFormulationMaterial
        End If

        If aFormulationMaterial.Children IsNot Nothing AndAlso aFormulationMaterial.Children.Count > 0 Then
            For Each child In aFormulationMaterial.Children
                Dim material = GetMaterialById(child, aId)
                If material IsNot Nothing Then
                    Return material
                End If
            Next
        End If

        Return Nothing
    End Function

    Private Sub SetNewMaterialProperties(aNewMaterial As FormulationMaterialDTO, aParentMaterial As FormulationMaterialDTO, Optional aChangeQuantity As Boolean = True)
        If aParentMaterial IsNot Nothing Then
            If aChangeQuantity Then
                ' This check uses the incoming Order before it is replaced below. A new material
                ' at order 0, or one whose order equals the last child's order, starts with
                ' quantity 0.
                If aNewMaterial.Order = 0 Or (aParentMaterial.Children.Any AndAlso aNewMaterial.Order = aParentMaterial.Children.Last().Order) Then
                    aNewMaterial.Quantity = 0
                End If
            End If
            aNewMaterial.Parent = aParentMaterial
            ' The order comes after the children with non-zero IDs. For example, three children
            ' with one ID of 0 give 2*10+10 = 30.
            aNewMaterial.Order = aParentMaterial.Children.Where(Function(x) x.MaterialUniqueID <> 0).Count * 10 + 10
            ' Level, parent ID, request and unit are inherited from the parent. The level is
            ' applied through the material's own subtree.
            SetLevelForMaterialHierarchy(aNewMaterial, aParentMaterial.Level + 1)
            aNewMaterial.ParentUniqueId = aParentMaterial.MaterialUniqueID
            aNewMaterial.Request = aParentMaterial.Request
            aNewMaterial.Unit = aParentMaterial.Unit
        Else
            aNewMaterial.Order = 0
            aNewMaterial.Level = 0
            aNewMaterial.ParentUniqueId = 0
        End If
    End Sub

    ''' <summary>
    ''' Sums the quantities of the direct children whose IDs are listed. IDs not among the children
    ''' add nothing, and an empty list gives 0.
    ''' </summary>
    Private Function GetChildrenMaterialQuantities(aParentMaterial As FormulationMaterialDTO, aChildrenIds As List(Of Decimal)) As Double
        Return aParentMaterial.Children.Where(Function(m) aChildrenIds.Contains(m.MaterialUniqueID)).Sum(Function(m) m.Quantity)
    End Function

    Private Function AddIntermediateLevelFromExplosion(aRequest As RequestFullDTO, aExplosionResult As BillOfMaterialExplosionItemDTO, aParentMaterial As FormulationMaterialDTO, aSelectedMaterials As List(Of Decimal)) As FormulationMaterialDTO
        Dim bomHeader = aRequest.FormulaWorkbench.FormulationBomHeader
        Dim materialHierarchy = aRequest.FormulaWorkbench.FormulationMaterial
        Dim requestId = aRequest.ID.Value
        Dim itemsCount = GetItemsCount(aExplosionResult)
        ' Reserves one contiguous ID range, sized by the explosion's item count. Its first value
        ' seeds IDs for the intermediate node and its descendants.
        Dim firstId = SequenceGenerator.GetSequenceRange(Of RndvFmMat)(itemsCount)

        Dim intermediateLevel = New FormulationMaterialDTO(requestId, aExplosionResult, firstId, Nothing, QuantityCalculator)
        BuildMaterialHierarchy(intermediateLevel, aExplosionResult, requestId, firstId)
        Dim layout = If(aRequest.FormulaWorkbench.FormulationGridLayouts IsNot Nothing, aRequest.FormulaWorkbench.FormulationGridLayouts.FirstOrDefault(Function(x) x.LayoutType = LayoutType.Material), Nothing)
        LoadAllData(intermediateLevel, layout, bomHeader, aExplosionResult, Nothing)

        ' The new level is synchronized with the existing hierarchy before attachment, so shared
        ' materials pick up values already on the tree.
        SynchronizeMaterialsHierarchy(materialHierarchy, intermediateLevel, bomHeader)

        ' The parent, the new level and the selected material IDs are passed to
        ' AttachAndRemoveMaterials. The new level is returned to the caller.
        AttachAndRemoveMaterials(aParentMaterial, intermediateLevel, aSelectedMaterials)
        Return intermediateLevel
    End Function


End Class
End Namespace

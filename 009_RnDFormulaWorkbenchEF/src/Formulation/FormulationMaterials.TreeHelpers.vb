' Helpers that reshape the formulation material tree and sync it with the Entity Framework model.
' AddIntermediateLevelInternal builds a new level material from a BOM header, loads its data, then
' calls AttachMaterialsToLevelMaterial to move the selected siblings under it. Every restructuring
' step renumbers sibling Order in steps of 10 and recomputes Level for whole subtrees. Other
' helpers build the tree from a BOM explosion, flatten it, attach a node by unique id, and look up
' parameters, attributes and prices. Database access goes through Session.Context, and the shared
' QuantityCalculator is passed into every node.
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.FormulaEvaluations
Imports RnD.Model.EF

Namespace Formulation
Partial Public Class FormulationMaterials
    Inherits RnD.FormulaWorkbench.EF.Factory.FWBBusinessObject
    Implements IFormulationMaterials

#Region "Methods"

#Region "Private Methods"

    ''' <summary>
    ''' Puts aLevelMaterial in the slot of the child whose id is first in aToRemove, then drops
    ''' every listed child. The first id must belong to a current child. Example: children [A,B,C,D]
    ''' with aToRemove = [C,A] gives C at index 2. A is removed before it, so after removal [B,D]
    ''' the insert goes at 2-1=1, giving [B,L,D] with orders 10,20,30. The removed children are not
    ''' attached to aLevelMaterial here.
    ''' </summary>
    Private Sub AttachAndRemoveMaterials(ByVal aParentMaterial As FormulationMaterialDTO, ByVal aLevelMaterial As FormulationMaterialDTO, ByVal aToRemove As List(Of Decimal))
        Dim lMaterialId As Decimal = aToRemove.First()
        Dim lMaterialIndex = aParentMaterial.Children.FindIndex(Function(material) material.MaterialUniqueID = lMaterialId)

        aLevelMaterial.Parent = aParentMaterial
        aLevelMaterial.ParentUniqueId = aParentMaterial.MaterialUniqueID
        ' Recomputes levels for aLevelMaterial's whole subtree, so descendants stay one deeper
        ' than their parent.
        SetLevelForMaterialHierarchy(aLevelMaterial, aParentMaterial.Level + 1)
        aLevelMaterial.Request = aParentMaterial.Request

        ' RemoveAll shifts later items left, so the insert index is reduced by the removed items
        ' that came before the target slot.
        Dim lRemovedBefore = aParentMaterial.Children.Take(lMaterialIndex).Count(Function(material) aToRemove.Contains(material.MaterialUniqueID))
        aParentMaterial.Children.RemoveAll(Function(material) aToRemove.Contains(material.MaterialUniqueID))
        aParentMaterial.Children.Insert(lMaterialIndex - lRemovedBefore, aLevelMaterial)

        ' Sibling order is rebuilt as 10, 20, 30… in list order.
        Dim lOrder = 0
        For Each lMaterial In aParentMaterial.Children
            lOrder += 10
            lMaterial.Order = lOrder
        Next
    End Sub
    ''' <summary>
    ''' Creates the intermediate material from the BOM header, with its quantity taken from the
    ''' selected children. It runs LoadAllData and syncs it against the request's formulation root,
    ''' then moves the selected children under it. aRequest.ID must have a value. The new material
    ''' is returned already linked into aParentMaterial.Children.
    ''' </summary>
    Private Function AddIntermediateLevelInternal(aRequest As RequestFullDTO, aBomHeader As BillOfMaterialHeaderDTO, aParentMaterial As FormulationMaterialDTO, aSelectedMaterials As List(Of Decimal)) As FormulationMaterialDTO
        Dim lHeader As FormulationBomHeaderDTO = aRequest.FormulaWorkbench.FormulationBomHeader
        Dim lMaterial As FormulationMaterialDTO = aRequest.FormulaWorkbench.FormulationMaterial

        Dim lRequest = aRequest.ID.Value
        Dim lLevelMaterial As New FormulationMaterialDTO()
        lLevelMaterial.Request = lRequest
        lLevelMaterial.Specification = aBomHeader.SP.GetValueOrDefault()
        lLevelMaterial.SpecificationVersion = aBomHeader.SP_Version.GetValueOrDefault()
        lLevelMaterial.MaterialValue = aBomHeader.MaterialValue
        ' An empty header description falls back to the material value.
        lLevelMaterial.Description = If(String.IsNullOrEmpty(aBomHeader.Description), aBomHeader.MaterialValue, aBomHeader.Description)
        lLevelMaterial.Unit = aBomHeader.Unit
        lLevelMaterial.Parent = aParentMaterial
        lLevelMaterial.ParentUniqueId = aParentMaterial.MaterialUniqueID
        lLevelMaterial.Quantity = GetChildrenMaterialQuantities(aParentMaterial, aSelectedMaterials)
        ' The id comes from the RndvFmMat sequence, the same key SaveOrUpdateCalculations compares
        ' with UNIQUE_ID.
        lLevelMaterial.MaterialUniqueID = SequenceGenerator.GetSequence(Of RndvFmMat)()
        Dim lMaterialLayout As FormulationLayoutDTO = Nothing
        ' With no grid layouts, LoadAllData receives Nothing for the layout.
        If aRequest.FormulaWorkbench.FormulationGridLayouts IsNot Nothing Then
            lMaterialLayout = aRequest.FormulaWorkbench.FormulationGridLayouts.FirstOrDefault(Function(x) x.LayoutType = LayoutType.Material)
        End If

        LoadAllData(lLevelMaterial, lMaterialLayout, lHeader, Nothing, Nothing)
        SynchronizeMaterialsHierarchy(lMaterial, lLevelMaterial, lHeader)
        AttachMaterialsToLevelMaterial(lLevelMaterial, aParentMaterial, aSelectedMaterials)
        Return lLevelMaterial
    End Function

    ''' <summary>
    ''' Inserts aLevelMaterial before the earliest selected child, in child order rather than
    ''' selection order. It removes all selected children from the parent and makes them the level
    ''' material's children, keeping their original order. Example: children [A,B,C,D] with selected
    ''' [D,B] gives [A,L,C] with orders 10,20,30, and L's children become [B,D] with orders 10,20.
    ''' At least one selected id must be a child, or First throws.
    ''' </summary>
    Private Sub AttachMaterialsToLevelMaterial(aLevelMaterial As FormulationMaterialDTO, aParentMaterial As FormulationMaterialDTO, aSelectedMaterials As List(Of Decimal))
        aLevelMaterial.Parent = aParentMaterial
        aLevelMaterial.ParentUniqueId = aParentMaterial.MaterialUniqueID
        aLevelMaterial.Level = aParentMaterial.Level + 1
        aLevelMaterial.Request = aParentMaterial.Request

        ' ToList snapshots the selection before the parent list changes. A deferred query would
        ' run after RemoveAll and find nothing.
        Dim lFirstMaterial = aParentMaterial.Children _
            .Where(Function(material) aSelectedMaterials.Contains(material.MaterialUniqueID)) _
            .ToList()

        Dim lMaterialIndex = aParentMaterial.Children.IndexOf(lFirstMaterial.First())
        ' Inserting before removing keeps the index valid and puts the level material in the first
        ' selected child's slot.
        aParentMaterial.Children.Insert(lMaterialIndex, aLevelMaterial)
        aParentMaterial.Children.RemoveAll(Function(material) aSelectedMaterials.Contains(material.MaterialUniqueID))

        Dim lOrder = 0
        For Each lMaterial In aParentMaterial.Children
            lOrder += 10
            lMaterial.Order = lOrder
        Next

        aLevelMaterial.Children = lFirstMaterial

        lOrder = 0
        For Each lChildMaterial In aLevelMaterial.Children
            lOrder += 10
            lChildMaterial.Parent = aLevelMaterial
            lChildMaterial.ParentUniqueId = aLevelMaterial.MaterialUniqueID
            lChildMaterial.Order = lOrder
            ' Each moved child's subtree is relevelled below the new level material.
            SetLevelForMaterialHierarchy(lChildMaterial, aLevelMaterial.Level + 1)
        Next
    End Sub

    ''' <summary>
    ''' Assigns aCurrentLevel to the node and increasing levels depth-first down its subtree. A
    ''' missing or empty Children list ends the recursion.
    ''' </summary>
    Private Sub SetLevelForMaterialHierarchy(aFormulationMaterial As FormulationMaterialDTO, aCurrentLevel As Decimal)
        aFormulationMaterial.Level = aCurrentLevel
        If aFormulationMaterial.Children IsNot Nothing AndAlso aFormulationMaterial.Children.Count > 0 Then
            For Each lChildMaterial In aFormulationMaterial.Children
                SetLevelForMaterialHierarchy(lChildMaterial, aCurrentLevel + 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gives the shared QuantityCalculator to the node and all its descendants. A Nothing node is
    ''' skipped.
    ''' </summary>
    Private Sub SetQuantityCalculatorRecursively(aFormulationMaterial As FormulationMaterialDTO)
        If aFormulationMaterial Is Nothing Then
            Return
        End If

        aFormulationMaterial.SetQuantityCalculator(QuantityCalculator)
        For Each lItem In aFormulationMaterial.Children
            SetQuantityCalculatorRecursively(lItem)
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search for the node whose id is aIdOfMaterial. It creates that node's Children
    ''' list if needed and adds aMaterialToAttach unless a child with the same unique id already
    ''' exists. It returns True on finding the node, even when nothing was added, which stops the
    ''' search. It returns False if the id is not in this subtree.
    ''' </summary>
    Private Function AttachMaterialToAnother(aExistingMaterial As FormulationMaterialDTO, aMaterialToAttach As FormulationMaterialDTO, aIdOfMaterial As Decimal) As Boolean
        If aExistingMaterial.MaterialUniqueID = aIdOfMaterial Then
            If aExistingMaterial.Children Is Nothing Then
                aExistingMaterial.Children = New List(Of FormulationMaterialDTO)
            End If
            If aExistingMaterial.Children.FirstOrDefault(Function(row) row.MaterialUniqueID = aMaterialToAttach.MaterialUniqueID) Is Nothing Then
                aExistingMaterial.Children.Add(aMaterialToAttach)
            End If
            Return True
        End If

        For Each lChildItem In aExistingMaterial.Children
            If AttachMaterialToAnother(lChildItem, aMaterialToAttach, aIdOfMaterial) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Matches on both parameter id and header. A Nothing list or no match returns Nothing.
    ''' </summary>
    Public Shared Function FindParameter(aParameters As List(Of FormulationParameterDTO), aParameterId As Decimal, aParameterHeader As String) As FormulationParameterDTO
        If aParameters Is Nothing Then Return Nothing

        Return aParameters.FirstOrDefault(Function(p) p.ParameterID = aParameterId AndAlso p.Header = aParameterHeader)
    End Function
    Public Shared Function FindAttribute(aAttributes As List(Of FormulationAttributeDTO), aAttributeId As Decimal, aType As Decimal) As FormulationAttributeDTO
        If aAttributes Is Nothing Then Return Nothing

        Return aAttributes.FirstOrDefault(Function(p) p.AttributeId = aAttributeId AndAlso p.Type = aType)
    End Function

    ''' <summary>
    ''' When aIsDynamic is True, the plant is compared with aDynamicPlant (default -1) and aPlantLO
    ''' is ignored. Example: FindPrice(list, 1, 5, True) matches PlantLo = -1, not 5.
    ''' </summary>
    Public Shared Function FindPrice(aPrices As List(Of FormulationPriceDTO), aPriceType As Decimal, aPlantLO As Decimal, aIsDynamic As Boolean, Optional aDynamicPlant As Decimal = -1) As FormulationPriceDTO
        If aPrices Is Nothing Then Return Nothing
        Return aPrices.FirstOrDefault(Function(p) p.PriceType = aPriceType AndAlso p.PlantLo = If(aIsDynamic, aDynamicPlant, aPlantLO))
    End Function

    ''' <summary>
    ''' Looks up the specification by its id and version pair and throws BusinessException when it
    ''' is absent, so callers always get a non-null entity.
    ''' </summary>
    Private Function GetSpecification(aSpecificationId As Decimal, aSpecificationVersion As Decimal) As RndvSp
        Dim lSpec = RnD.Model.EF.ExtensionMethods.ExtensionMethods.FindFast(Of RndvSp)(Session.Context.RndvSp, Session.Context, aSpecificationId, aSpecificationVersion)
        If lSpec Is Nothing Then
            Throw New BusinessException($"Specification {aSpecificationId}, version {aSpecificationVersion} does not exists!")
        End If
        Return lSpec
    End Function

    ''' <summary>
    ''' Checks whether any BOM item rows exist for this specification version.
    ''' </summary>
    Private Function BomHeaderHasBomItems(aSpecificationId As Decimal, aSpecificationVersion As Decimal) As Boolean
        Return Session.Context.RndvBomItem.Where(Function(x) x.SP = aSpecificationId AndAlso x.SP_VERSION = aSpecificationVersion).Count > 0
    End Function

    ''' <summary>
    ''' Copies the specification key and the header's alternative, usage, location, base quantity
    ''' and unit. IsDevelopment is fixed to "0", and the explosion date is the header's planned
    ''' effective date.
    ''' </summary>
    Private Function CreateBomExplosionParameters(aSpec As RndvSp, aBomHeader As BillOfMaterialHeaderDTO) As BillOfMaterialExplosionParametersDTO
        Dim lParameters As New BillOfMaterialExplosionParametersDTO()
        lParameters.SP = aSpec.SP
        lParameters.SP_Version = aSpec.SP_VERSION
        lParameters.Alternative = aBomHeader.Alternative
        lParameters.BomUsage = aBomHeader.BomUsage
        lParameters.Location = aBomHeader.Location
        lParameters.BaseQuantity = aBomHeader.BaseQuantity
        lParameters.IsDevelopment = "0"
        lParameters.ExplosionDate = aBomHeader.PlannedEffectiveDate
        lParameters.Unit = aBomHeader.Unit

        Return lParameters
    End Function

    ''' <summary>
    ''' Candidates are the request's RndvFmMat entities plus every RndvFmMat in Added state in the
    ''' context. Each DTO with a material value and a non-zero id has its calculated parameters
    ''' saved onto the matching entity, which is then taken off the candidate list. Leftovers are
    ''' removed from the request's collection. Example: entities 1,2,3 with DTOs 1,3 removes 2. A
    ''' Nothing list does nothing.
    ''' </summary>
    Private Sub SaveOrUpdateCalculations(aRequestId As Decimal, aMaterialList As List(Of FormulationMaterialDTO))
        If aMaterialList IsNot Nothing Then

            Dim lRequest = RnD.Model.EF.ExtensionMethods.ExtensionMethods.FindFast(Of RndvRq)(Session.Context.RndvRq, Session.Context, aRequestId)
            Dim lCurentMaterials = lRequest.RndvFmMat.ToList()

            ' Entities pending insertion are included so materials created in this unit of work
            ' can be matched too.
            Dim lNewMaterials = Session.Context.ChangeTracker.Entries(Of RndvFmMat).
                                                     Where(Function(x)
                                                               Return x.State = EntityState.Added
                                                           End Function).Select(Function(x) x.Entity).
                                                     ToList()
            If lNewMaterials IsNot Nothing AndAlso lNewMaterials.Any() Then
                lCurentMaterials.AddRange(lNewMaterials)
            End If

            For Each lMaterial In aMaterialList

                If (Not String.IsNullOrEmpty(lMaterial.MaterialValue) AndAlso Not lMaterial.MaterialUniqueID = 0) Then
                    Dim lExisting = lCurentMaterials.FirstOrDefault(Function(x) x.UNIQUE_ID = lMaterial.MaterialUniqueID)

                    If lExisting IsNot Nothing Then
                        CalculatedParameters.SaveOrUpdate(lExisting, lMaterial)
                        lCurentMaterials.Remove(lExisting)
                    End If
                End If
            Next

            ' Only entities that matched no DTO are left at this point.
            For Each lMaterialToRemove In lCurentMaterials
                lRequest.RndvFmMat.Remove(lMaterialToRemove)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds children in pre-order. aCurrentSequence is ByRef so numbering continues across
    ''' sibling subtrees. Example: starting at s with items X (child Y) and Z gives X=s+1, Y=s+2,
    ''' Z=s+3.
    ''' </summary>
    Private Sub BuildMaterialHierarchy(aParentMaterial As FormulationMaterialDTO, aExplosionItem As BillOfMaterialExplosionItemDTO, aRequestId As Decimal, ByRef aCurrentSequence As Decimal)
        For Each lExplosionItem In aExplosionItem.Items
            aCurrentSequence += 1

            Dim lMaterial As New FormulationMaterialDTO(aRequestId, lExplosionItem, aCurrentSequence, aParentMaterial, QuantityCalculator)
            aParentMaterial.Children.Add(lMaterial)
            BuildMaterialHierarchy(lMaterial, lExplosionItem, aRequestId, aCurrentSequence)
        Next
    End Sub

    ''' <summary>
    ''' Flattens the tree in pre-order into aList. A node with an empty MaterialValue is skipped
    ''' together with its whole subtree.
    ''' </summary>
    Private Sub BuildMaterialList(aParentMaterial As FormulationMaterialDTO, aList As List(Of FormulationMaterialDTO))
        If aParentMaterial IsNot Nothing AndAlso Not String.IsNullOrEmpty(aParentMaterial.MaterialValue) Then
            aList.Add(aParentMaterial)
            If aParentMaterial.Children IsNot Nothing AndAlso aParentMaterial.Children.Count > 0 Then
                For Each lChildMaterial In aParentMaterial.Children
                    BuildMaterialList(lChildMaterial, aList)
                Next
            End If
        End If
    End Sub

#End Region

#End Region

End Class
End Namespace

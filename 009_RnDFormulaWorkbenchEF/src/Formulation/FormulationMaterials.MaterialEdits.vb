' Edits the child lists of a formulation's material tree and keeps their Order values spaced in
' steps of 10. The methods also trigger quantity calculations, save the tree and set up the BOM
' header and plant location. ReplaceMaterial is built from RemoveMaterial followed by AddMaterial,
' and AddMaterial calls MoveMaterial when it is given a target index. The string overloads first
' look up a specification, then hand a built material to the DTO overloads. Hierarchy
' synchronization and the QuantityCalculator suspend, disable and resume calls bracket these
' edits, so their order matters when changing them.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Materials
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Location
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.PropertyMap
Imports RnD.Common
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.FormulaWorkbench.EF.Factory

Namespace Formulation

    Partial Public Class FormulationMaterials
        Inherits FWBBusinessObject
        Implements IFormulationMaterials


        ''' <summary>
        ''' Removes one child from its parent and renumbers the later siblings. It then recalculates
        ''' the makeup material and all calculations, and drops any favorites that point to the
        ''' removed material. Nothing happens if the request, the parent or its child list is null,
        ''' or if the material is not a child of the parent.
        ''' </summary>
        <RequiredAccessRight(FWBApplicationDefinitions.Instance.FWB_FORMULATION_MATERIALS, RnDAccessType.Modify)>
        Public Sub RemoveMaterial(ByVal aRequest As RequestFullDTO, ByVal aParentMaterial As FormulationMaterialDTO,
                          ByVal aMaterialToRemove As FormulationMaterialDTO) Implements IFormulationMaterials.RemoveMaterial


            ' IndexOf relies on the equality of the DTO type, so the material to remove must be
            ' one of the parent's children.
            If aRequest IsNot Nothing AndAlso aParentMaterial IsNot Nothing AndAlso aParentMaterial.Children IsNot Nothing Then
                ' Get the index of the material to remove
                Dim lIndexOfMaterial = aParentMaterial.Children.IndexOf(aMaterialToRemove)

                ' If the material was found
                If lIndexOfMaterial >= 0 Then
                    ' Recalculate indexes of materials with higher index
                    If lIndexOfMaterial < aParentMaterial.Children.Count - 2 Then
                        ' The renumbering runs before the removal, so indexes still refer to the
                        ' full list. For example, with orders 10,20,30,40, removing index 0 (0 <
                        ' 4-2) lowers the other three to 10,20,30.
                        For lInd = lIndexOfMaterial + 1 To aParentMaterial.Children.Count - 1
                            aParentMaterial.Children(lInd).Order -= 10
                        Next
                    End If

                    ' Remove the material
                    aParentMaterial.Children.Remove(aMaterialToRemove)

                    ' Flag the parent material as changed and save context
                    aParentMaterial.ItemChanged = NullableBool.True

                    ' Adjust makeup material of the parent
                    QuantityCalculator.AdjustMakeUpMaterial(aParentMaterial)

                    ' Trigger calculations
                    TriggerCalculations(aRequest, CalculationsFor.All, True, Nothing)

                    ' Get all favorites
                    Dim lAllFavorites As List(Of FormulationFavoriteDTO) = aRequest.FormulaWorkbench?.FormulationFavorites?.ToList()
                    ' Favorites are matched on the removed material's MaterialUniqueID. The
                    ' filtered copy is assigned back only when a favorites list exists and is not
                    ' empty.
                    If lAllFavorites IsNot Nothing AndAlso lAllFavorites.Any() Then
                        ' Remove favorites
                        lAllFavorites.RemoveAll(Function(aFavMat) aFavMat.MaterialID = aMaterialToRemove.MaterialUniqueID)
                        aRequest.FormulaWorkbench.FormulationFavorites = lAllFavorites
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Attaches a material under a parent. It inherits the parent's level plus one, the
        ''' parent's id and reference, the request and the unit. The material gets the next Order,
        ''' is synchronized against the whole formulation tree and, when aAt is 0 or more, is moved
        ''' to that index. Quantity calculations stay suspended while this runs, and the makeup
        ''' adjustment and full calculation run afterwards. Nothing happens if either material is
        ''' null.
        ''' </summary>
        <RequiredAccessRight(FWBApplicationDefinitions.Instance.FWB_FORMULATION_MATERIALS, RnDAccessType.Modify)>
        Public Overloads Sub AddMaterial(ByVal aRequest As RequestFullDTO, ByVal aCurrentLayout As FormulationLayoutDTO,
                                         ByVal aParentMaterial As FormulationMaterialDTO,
                                         ByVal aMaterialToAdd As FormulationMaterialDTO, Optional aAt As Integer = -1,
                                         Optional aDoLoadData As Boolean = True) Implements IFormulationMaterials.AddMaterial
            If aParentMaterial IsNot Nothing AndAlso aMaterialToAdd IsNot Nothing Then
                ' Calculate level of new material
                aMaterialToAdd.Level = aParentMaterial.Level + 1

                ' Set parent
                aMaterialToAdd.ParentUniqueId = aParentMaterial.MaterialUniqueID

                ' Set reference to the parent material
                aMaterialToAdd.Parent = aParentMaterial

                ' Apply the same request reference to new material
                aMaterialToAdd.Request = aParentMaterial.Request

                ' Apply the same base unit reference to new material
                aMaterialToAdd.Unit = aParentMaterial.Unit

                ' Update children with new level
                UpdateChildLevels(aMaterialToAdd)

                ' Initialize the children list if null
                If aParentMaterial.Children Is Nothing Then
                    ' A parent with no child list gets an empty one, so the Order lookup and the
                    ' Add below always have a list to work on.
                    aParentMaterial.Children = New List(Of FormulationMaterialDTO)
                End If

                ' Set the order
                Dim lLastOrder As Decimal = 0
                ' The new Order is the highest existing Order plus 10, not the count times 10. For
                ' example, orders 10,20,30 give 40, and an empty list gives 10.
                If aParentMaterial.Children.Any() Then
                    lLastOrder = aParentMaterial.Children.OrderByDescending(
                        Function(aMat) aMat.Order).First().Order
                End If
                aMaterialToAdd.Order = lLastOrder + 10 ' Increase the index by 10

                ' Suspend quantity calculations
                QuantityCalculator.SuspendCalculations()

                ' Loading details needs aRequest.FormulaWorkbench and its BOM header. The
                ' synchronization below reads them whether or not data is loaded.
                If aDoLoadData Then
                    ' Load details for the new material
                    LoadDataForFormulationMaterial(aMaterialToAdd, aCurrentLayout,
                                                   aRequest.FormulaWorkbench.FormulationBomHeader, Nothing)
                End If

                ' Synchronize hierarchy
                Dim lFormulationMaterials As FormulationMaterialDTO = aRequest.FormulaWorkbench.FormulationMaterial
                ' Definitions flow from the formulation's root material into the new material and
                ' all of its descendants. This happens before the material is added to the parent.
                SynchronizeMaterialsHierarchy(lFormulationMaterials, aMaterialToAdd, aRequest.FormulaWorkbench.FormulationBomHeader)

                ' Add the material
                aParentMaterial.Children.Add(aMaterialToAdd)

                ' Flag the parent material as changed
                aParentMaterial.ItemChanged = NullableBool.True

                ' Position the material
                If aAt >= 0 Then
                    ' The material is already the last child here, so aAt may range from 0 to the
                    ' new child count minus 1. MoveMaterial then renumbers every sibling.
                    MoveMaterial(aParentMaterial, aMaterialToAdd, aAt)
                End If

                ' Resume quantity calculations
                QuantityCalculator.ResumeCalculations()

                ' Adjust makeup material of the parent
                QuantityCalculator.AdjustMakeUpMaterial(aParentMaterial)

                ' Trigger calculations
                TriggerCalculations(aRequest, CalculationsFor.All, True, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Resolves aMaterialValue, with an optional version, to a specification. If found, the
        ''' material is built by CreateMaterial. Otherwise a bare material is built, and either way
        ''' it goes to the DTO overload with data loading on.
        ''' </summary>
        <RequiredAccessRight(FWBApplicationDefinitions.Instance.FWB_FORMULATION_MATERIALS, RnDAccessType.Modify)>
        Public Overloads Sub AddMaterial(
            ByVal aRequest As RequestFullDTO,
            ByVal aCurrentLayout As FormulationLayoutDTO,
            ByVal aParentMaterial As FormulationMaterialDTO,
            ByVal aMaterialValue As String,
            Optional ByVal aVersion As Nullable(Of Decimal) = Nothing,
            Optional aAt As Integer = -1) Implements IFormulationMaterials.AddMaterial

            ' Initialize the material to add
            Dim lNewMaterial As FormulationMaterialDTO = Nothing

            ' Get the specification
            Dim lSpecification As SpecificationKeysDTO = Specification.GetSpecification(aMaterialValue, aVersion)

            ' If the specification exists
            If lSpecification IsNot Nothing Then
                ' Add the new material
                lNewMaterial = CreateMaterial(aRequest.ID.Value, lSpecification.ID.Value,
                                lSpecification.Version.Value, aCurrentLayout, Nothing,
                                aRequest.FormulaWorkbench.FormulationBomHeader, Nothing)
            Else
                ' Create new material
                Dim lNewMat As New FormulationMaterialDTO
                ' Without a specification, the typed value is used as both the material value and
                ' the description. Specification and version are set to 0.
                lNewMat.MaterialValue = aMaterialValue
                lNewMat.Description = aMaterialValue
                lNewMat.Request = aRequest.ID.Value
                lNewMat.Specification = 0
                lNewMat.SpecificationVersion = 0
                lNewMaterial = lNewMat
            End If

            ' Add the material
            AddMaterial(aRequest, aCurrentLayout, aParentMaterial, lNewMaterial, aAt, True)

        End Sub

        ''' <summary>
        ''' Same specification lookup as the string AddMaterial. The result goes to the DTO
        ''' ReplaceMaterial with no reverse synchronization and with data loading on.
        ''' </summary>
        <RequiredAccessRight(FWBApplicationDefinitions.Instance.FWB_FORMULATION_MATERIALS, RnDAccessType.Modify)>
        Public Sub ReplaceMaterial(
            ByVal aRequest As RequestFullDTO,
            ByVal aCurrentLayout As FormulationLayoutDTO,
            ByVal aParentMaterial As FormulationMaterialDTO,
            ByVal aMaterialToReplace As FormulationMaterialDTO,
            ByVal aMaterialValue As String,
            Optional ByVal aVersion As Nullable(Of Decimal) = Nothing) Implements IFormulationMaterials.ReplaceMaterial

            ' Initialize the material to replace
            Dim lNewMaterial As FormulationMaterialDTO = Nothing

            ' Get the specification
            Dim lSpecification As SpecificationKeysDTO = Specification.GetSpecification(aMaterialValue, aVersion)

            ' If the specification exists
            If lSpecification IsNot Nothing Then
                ' Add the new material
                lNewMaterial = CreateMaterial(aRequest.ID.Value, lSpecification.ID.Value,
                                lSpecification.Version.Value, aCurrentLayout, Nothing,
                                aRequest.FormulaWorkbench.FormulationBomHeader, Nothing)
            Else
                ' Create new material
                Dim lNewMat As New FormulationMaterialDTO
                lNewMat.MaterialValue = aMaterialValue
                lNewMat.Description = aMaterialValue
                lNewMat.Request = aRequest.ID.Value
                lNewMat.Specification = 0
                lNewMat.SpecificationVersion = 0
                lNewMaterial = lNewMat
            End If

            ' Replace the material
            ReplaceMaterial(aRequest, aCurrentLayout, aParentMaterial, aMaterialToReplace, lNewMaterial, False, True)

        End Sub

        ''' <summary>
        ''' Swaps a child for a new material at the same position and keeps its quantity. The steps
        ''' are: remove the old child, copy its quantity, synchronize, then add the new one at the
        ''' old index. Nothing happens if any argument or the parent's child list is null, or if the
        ''' old material is not a child.
        ''' </summary>
        <RequiredAccessRight(FWBApplicationDefinitions.Instance.FWB_FORMULATION_MATERIALS, RnDAccessType.Modify)>
        Public Sub ReplaceMaterial(ByVal aRequest As RequestFullDTO, ByVal aCurrentLayout As FormulationLayoutDTO, ByVal aParentMaterial As FormulationMaterialDTO,
                                   ByVal aMaterialToReplace As FormulationMaterialDTO,
                                   ByVal aNewMaterial As FormulationMaterialDTO,
                                   Optional ByVal aSynchronizeOldMaterialsWithNewMaterial As Boolean = False,
                                   Optional ByVal aLoadDataOnAddMaterial As Boolean = True) Implements IFormulationMaterials.ReplaceMaterial
            ' If the old material and the new one are valid do the replace
            If aRequest IsNot Nothing AndAlso aParentMaterial IsNot Nothing AndAlso
                aParentMaterial.Children IsNot Nothing AndAlso aMaterialToReplace IsNot Nothing AndAlso
                aNewMaterial IsNot Nothing Then

                ' The prior enabled state is kept so that calculations are turned back on only if
                ' they were on before this call.
                Dim lCalcEnabled As Boolean = QuantityCalculator.CalculationsEnabled
                QuantityCalculator.DisableCalculations()

                ' Get the index of the material to replace
                Dim lIndexOfMaterial = aParentMaterial.Children.IndexOf(aMaterialToReplace)

                ' If the material was found
                If lIndexOfMaterial >= 0 Then
                    ' Remove old material
                    RemoveMaterial(aRequest, aParentMaterial, aMaterialToReplace)

                    ' Set the same quantity as the replacing material
                    aNewMaterial.Quantity = aMaterialToReplace.Quantity

                    ' Set the same order as the replacing material
                    aNewMaterial.Order = aMaterialToReplace.Order

                    ' Synchronize the hierarchy
                    Dim lFormulationMaterials As FormulationMaterialDTO = aRequest.FormulaWorkbench.FormulationMaterial
                    ' When the flag is set, the new material is the reference and the whole
                    ' formulation tree is synchronized from it. Otherwise the new material and its
                    ' children are synchronized from the formulation root.
                    If aSynchronizeOldMaterialsWithNewMaterial Then
                        SynchronizeMaterialsHierarchy(aNewMaterial, lFormulationMaterials, aRequest.FormulaWorkbench.FormulationBomHeader)
                    Else
                        SynchronizeMaterialsHierarchy(lFormulationMaterials, aNewMaterial, aRequest.FormulaWorkbench.FormulationBomHeader)
                    End If

                    ' Insert new material
                    AddMaterial(aRequest, aCurrentLayout, aParentMaterial, aNewMaterial, lIndexOfMaterial, aLoadDataOnAddMaterial)

                    ' The Order copied above is replaced inside AddMaterial. There it becomes the
                    ' highest sibling Order plus 10, and MoveMaterial then renumbers the children,
                    ' so the old position comes from the index, not the copied value.
                    If lCalcEnabled Then
                        QuantityCalculator.EnableCalculations()
                    End If

                    ' This runs after calculations are restored, so the last full recalculation
                    ' reflects the finished replacement.
                    TriggerCalculations(aRequest, CalculationsFor.All, True, Nothing)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Moves a child to a new index and renumbers all children as 10, 20, 30 and so on in list
        ''' order. Nothing happens if the parent, the material or the child list is null.
        ''' </summary>
        <RequiredAccessRight(FWBApplicationDefinitions.Instance.FWB_FORMULATION_MATERIALS, RnDAccessType.Modify)>
        Public Sub MoveMaterial(ByVal aParentMaterial As FormulationMaterialDTO,
                                ByVal aMaterialToMove As FormulationMaterialDTO,
                                ByVal aNewIndex As Integer) Implements IFormulationMaterials.MoveMaterial
            If aParentMaterial IsNot Nothing AndAlso aMaterialToMove IsNot Nothing AndAlso
                aParentMaterial.Children IsNot Nothing Then
                ' Check new index
                If aNewIndex < 0 OrElse aParentMaterial.Children.Count < aNewIndex + 1 Then
                    ' Valid indexes are 0 to Count-1, checked before the removal. For example,
                    ' with 3 children, index 3 fails because 3 < 4.
                    Throw New IndexOutOfRangeException("The new position cannot be negative or exceed the " &
                                                       "number of child materials already present")
                End If

                ' Remove the material
                aParentMaterial.Children.Remove(aMaterialToMove)

                ' Update the child at new index
                aParentMaterial.Children.Insert(aNewIndex, aMaterialToMove)

                ' Reorder entire list
                For lInd = 1 To aParentMaterial.Children.Count
                    ' Renumbering follows list position. For example, moving C to index 0 in A,B,C
                    ' gives C=10, A=20, B=30.
                    aParentMaterial.Children.Item(lInd - 1).Order = lInd * 10
                Next
            End If
        End Sub

        ''' <summary>
        ''' Saves the new tree only when the object comparer finds at least one difference from the
        ''' old tree. Every material in the new tree is flattened into one list and saved, not just
        ''' the changed ones.
        ''' </summary>
        <RequiredAccessRight(FWBApplicationDefinitions.Instance.FWB_FORMULATION_MATERIALS, RnDAccessType.Modify)>
        Public Sub UpdateMaterials(aRequestId As Decimal, aNewRootMaterial As FormulationMaterialDTO, aOldRootMaterial As FormulationMaterialDTO) Implements IFormulationMaterials.UpdateMaterials
            ' Compare materials
            Dim lObjComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer()
            Dim lResult As ComparisonResult = lObjComparer.Compare(aNewRootMaterial, aOldRootMaterial)
            ' If the new root is null but differs from the old one, SaveOrUpdate receives an empty
            ' list.
            If lResult.Differences.Any() Then
                ' Initialize list of modified arguments
                Dim lAllModifiedMaterials As New List(Of FormulationMaterialDTO)

                ' Build the material list
                If aNewRootMaterial IsNot Nothing Then
                    BuildMaterialList(aNewRootMaterial, lAllModifiedMaterials)
                End If

                ' Save the formulation Materials
                SaveOrUpdate(aRequestId, lAllModifiedMaterials)
            End If
        End Sub

        ''' <summary>
        ''' Unlike UpdateMaterials, this does no comparison. It always flattens the tree and saves
        ''' only the calculation data, with an empty list when the root is null.
        ''' </summary>
        Public Sub UpdateCalculatedParameters(aRequestId As Decimal, aNewRootMaterial As FormulationMaterialDTO) Implements IFormulationMaterials.UpdateCalculatedParameters
            ' Initialize list of modified arguments
            Dim lAllModifiedMaterials As New List(Of FormulationMaterialDTO)

            ' Build the material list
            If aNewRootMaterial IsNot Nothing Then
                BuildMaterialList(aNewRootMaterial, lAllModifiedMaterials)
            End If

            ' Save the formulation Materials
            SaveOrUpdateCalculations(aRequestId, lAllModifiedMaterials)
        End Sub

        ''' <summary>
        ''' Reads location, alternative and usage from the BOM header through .Value and delegates
        ''' to the public initializer. Nothing happens if the request or the header is null.
        ''' </summary>
        Friend Sub InitializeLocationAndFormulationHeader(aRequest As RequestFullDTO, aBomHeader As BillOfMaterialHeaderDTO)
            If aRequest IsNot Nothing AndAlso aBomHeader IsNot Nothing Then
                InitializeFromulationLocationAndHeader(aRequest, aBomHeader.Location.Value, aBomHeader.Alternative.Value, aBomHeader.BomUsage.Value)
            End If
        End Sub

        ''' <summary>
        ''' Replaces the workbench's BOM header with a new one for this request and sets the
        ''' request's plant location type to aPlantId. Any previous header values are discarded.
        ''' Nothing happens if the request or its FormulaWorkbench is null.
        ''' </summary>
        Public Sub InitializeFromulationLocationAndHeader(aRequest As RequestFullDTO, aPlantId As Decimal, Optional aAlternative As Decimal = 0, Optional aUsage As Decimal = 0) Implements IFormulationMaterials.InitializeFromulationLocationAndHeader
            If aRequest IsNot Nothing AndAlso aRequest.FormulaWorkbench IsNot Nothing Then
                aRequest.FormulaWorkbench.FormulationBomHeader = New FormulationBomHeaderDTO() With {
                    .Request = aRequest.ID.Value,
                    .Alternative = aAlternative,
                    .BomUsage = aUsage,
                    .Location = aPlantId
                    }

                ' Initialize locations if they are not yet set
                If aRequest.LocationTypes Is Nothing Then
                    ' Location types are loaded from storage only once. Types that are already set
                    ' are kept and edited in place.
                    aRequest.LocationTypes = Locations.GetRequestLocations(aRequest.ID)
                End If

                Dim lPlanLocTypeID As Decimal = GetPlantLocationTypeID()

                ' Check if request has Plant location and initialize it accordingly
                Dim lPlantLocationType As LocationTypeDTO = aRequest.LocationTypes?.FirstOrDefault(
                    Function(aLt) aLt.ID = lPlanLocTypeID
                    )
                If lPlantLocationType IsNot Nothing Then
                    ' The plant id is stored as text, so 1000 becomes "1000". The value is written
                    ' only when it differs.
                    If lPlantLocationType.Value <> aPlantId.ToString() Then
                        lPlantLocationType.Value = aPlantId.ToString()
                    End If
                Else
                    Dim lPlantLocation As LocationTypeDTO = LocationType.GetFull(lPlanLocTypeID)
                    lPlantLocation.Value = aPlantId.ToString()
                    ' The existing location types are copied into a new list, or an empty one is
                    ' made, before the fetched plant type is appended and the list is assigned
                    ' back.
                    Dim lAllLocs As List(Of LocationTypeDTO) = aRequest.LocationTypes?.ToList()
                    If lAllLocs Is Nothing Then
                        lAllLocs = New List(Of LocationTypeDTO)
                    End If
                    lAllLocs.Add(lPlantLocation)
                    aRequest.LocationTypes = lAllLocs
                End If
            End If
        End Sub
        ''' <summary>
        ''' Applies SynchronizeMaterialDefinitions to aMaterialToSynchronize and then to each
        ''' descendant, depth-first and parent before children. Every node uses the same reference
        ''' material and header. aMaterialToSynchronize must not be null.
        ''' </summary>
        Public Sub SynchronizeMaterialsHierarchy(aReferenceMaterial As FormulationMaterialDTO, aMaterialToSynchronize As FormulationMaterialDTO, aFormulationBomHeader As FormulationBomHeaderDTO) Implements IFormulationMaterials.SynchronizeMaterialsHierarchy
            SynchronizeMaterialDefinitions(aReferenceMaterial, aMaterialToSynchronize, aFormulationBomHeader)
            ' Recursion stops at materials whose child list is null or empty.
            If aMaterialToSynchronize.Children IsNot Nothing AndAlso aMaterialToSynchronize.Children.Count > 0 Then
                For Each lMat As FormulationMaterialDTO In aMaterialToSynchronize.Children
                    SynchronizeMaterialsHierarchy(aReferenceMaterial, lMat, aFormulationBomHeader)
                Next
            End If
        End Sub
    End Class

End Namespace

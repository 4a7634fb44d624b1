' Loads data for new formulation materials, inserts an intermediate level under a parent material,
' checks and refreshes specification versions, and removes a material entity's dependent rows.
' Adding an intermediate level suspends the quantity calculator, changes the material tree,
' reattaches calculators across the whole tree, resumes, and then triggers a full recalculation,
' in that order. Refreshing finds the latest SP_VERSION for the specification and locates the
' material in the tree. It then replaces either the root material or every material under the
' root's children that shares the target's MaterialValue.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports System.Linq.Expressions
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports PostSharp.Patterns.Contracts
Imports System.Data.Entity
Imports RnD.Model.EF
Imports RnD.FormulaWorkbench.EF.Factory

Namespace Formulation
    Partial Public Class FormulationMaterials
        Inherits FWBBusinessObject
        Implements IFormulationMaterials

#Region "Add Entities Methods"

        <FormulationMaterialEditsAspect>
        <StandardRolesAspect(UserRolesFWB.FWBCreateFormula)>
        <RequestMaterialsSavedAspect()>
        Public Function LoadDataForFormulationMaterial(ByVal aMaterial As FormulationMaterialDTO,
                                                       ByVal aCurrentLayout As FormulationLayoutDTO,
                                                       ByVal aFormulationBomHeader As FormulationBomHeaderDTO,
                                                       Optional ByVal aSyncMaterial As FormulationMaterialDTO = Nothing) As FormulationMaterialDTO Implements IFormulationMaterials.LoadDataForFormulationMaterial

            ' A zero ID gets a fresh value from the RndvFmMat sequence, so LoadAllData always
            ' receives an identified material.
            If aMaterial.MaterialUniqueID = 0 Then aMaterial.MaterialUniqueID = SequenceGenerator.GetSequence(Of RndvFmMat)()
            LoadAllData(aMaterial, aCurrentLayout, aFormulationBomHeader, Nothing, aSyncMaterial)
            Return aMaterial
        End Function

        <FormulationMaterialEditsAspect>
        <StandardRolesAspect(UserRolesFWB.FWBCreateFormula)>
        <RequestMaterialsSavedAspect()>
        Public Function LoadDataForFormulationMaterial(ByVal aRequest As RequestFullDTO, ByVal aMaterial As FormulationMaterialDTO, Optional ByVal aParentMaterialId As Decimal = -1) As FormulationMaterialDTO Implements IFormulationMaterials.LoadDataForFormulationMaterial
            Dim lFormulation = aRequest.FormulaWorkbench.FormulationMaterial

            ' By default the passed object is loaded, but when the parent's direct children
            ' already hold a material with the same ID, that instance from the tree is loaded
            ' instead. Only direct children are searched, and a missing parent leaves aMaterial in
            ' use.
            Dim lParentMaterial = aMaterial
            If aParentMaterialId > 0 Then
                Dim lMaterialParent = GetMaterialById(lFormulation, aParentMaterialId)
                If lMaterialParent IsNot Nothing Then
                    If lMaterialParent.Children.Any(Function(x) x.MaterialUniqueID = aMaterial.MaterialUniqueID) Then
                        lParentMaterial = lMaterialParent.Children.FirstOrDefault(Function(x) x.MaterialUniqueID = aMaterial.MaterialUniqueID)
                    End If
                End If
            End If
            ' The ID is assigned here because lParentMaterial may differ from aMaterial, so
            ' whichever object is returned gets the ID.
            If lParentMaterial.MaterialUniqueID = 0 Then lParentMaterial.MaterialUniqueID = SequenceGenerator.GetSequence(Of RndvFmMat)()
            ' aParentMaterialId is passed on unchanged, including the default -1 when no parent
            ' was given.
            LoadDataForNewMaterialDoCalculations(aRequest, lParentMaterial, aParentMaterialId, Nothing)

            Return lParentMaterial
        End Function


        <FormulationMaterialEditsAspect>
        <StandardRolesAspect(UserRolesFWB.FWBCreateFormula)>
        <RequestMaterialsSavedAspect()>
        Public Function AddIntermediateLevelFromExplosion(aRequest As RequestFullDTO, aBillOfMaterialKey As BillOfMaterialExplosionParametersDTO, aParentMaterialId As Decimal, aSelectedMaterials As List(Of Decimal)) As FormulationMaterialDTO Implements IFormulationMaterials.AddIntermediateLevelFromExplosion
            If aRequest.FormulaWorkbench Is Nothing Then Throw New BusinessException("Formula Workbench cannot be empty.")
            If aSelectedMaterials.Count = 0 Then Throw New BusinessException("No selected materials were provided.")

            Dim lParentMaterial = GetMaterialById(aRequest.FormulaWorkbench.FormulationMaterial, aParentMaterialId)
            ' The parent's selected children supply the weight the intermediate level must carry,
            ' and that weight becomes the explosion's base quantity.
            Dim lInputWeight = GetChildrenMaterialQuantities(lParentMaterial, aSelectedMaterials)

            aBillOfMaterialKey.BaseQuantity = lInputWeight
            Dim lBill = BillOfMaterialExplosion.Explode(aBillOfMaterialKey, New FwbQuantityCalculationStrategy(Session), False)

            ' If the explosion yields no bill, the call returns Nothing without suspending
            ' calculations or touching the tree.
            If lBill IsNot Nothing Then
                ' Calculations stay suspended while the tree is edited and are resumed only after
                ' calculators are reattached.
                QuantityCalculator.SuspendCalculations()

                Dim lParentMaterialReady = AddIntermediateLevelFromExplosion(aRequest, lBill, lParentMaterial, aSelectedMaterials)
                ' The new level's quantity is set after it is built, to the same weight that was
                ' fed into the explosion.
                lParentMaterialReady.Quantity = lInputWeight

                ' Calculators are set over the whole formulation from the root, not only the new
                ' branch, before resuming.
                SetQuantityCalculatorRecursively(aRequest.FormulaWorkbench.FormulationMaterial)
                QuantityCalculator.ResumeCalculations()
                ' One full recalculation replaces the per-edit calculations skipped while
                ' suspended.
                TriggerCalculations(aRequest, CalculationsFor.All, True, Nothing)

                Return lParentMaterialReady
            End If
            Return Nothing
        End Function

        <FormulationMaterialEditsAspect>
        <StandardRolesAspect(UserRolesFWB.FWBCreateFormula)>
        <RequestMaterialsSavedAspect()>
        Public Function AddIntermediateLevel(aRequest As RequestFullDTO, aBomHeader As BillOfMaterialHeaderDTO, aParentMaterialId As Decimal, aSelectedMaterials As List(Of Decimal)) As FormulationMaterialDTO Implements IFormulationMaterials.AddIntermediateLevel
            If aRequest.FormulaWorkbench Is Nothing Then Throw New BusinessException("Formula Workbench cannot be empty.")
            If aSelectedMaterials.Count = 0 Then Throw New BusinessException("No selected materials were provided.")

            Dim lParentMaterial = GetMaterialById(aRequest.FormulaWorkbench.FormulationMaterial, aParentMaterialId)

            ' Follows the same suspend, build, reattach, resume, recalculate order as the
            ' explosion variant, but uses the given bill header directly and has no empty-result
            ' branch.
            QuantityCalculator.SuspendCalculations()

            Dim lParentMaterialReady = AddIntermediateLevelInternal(aRequest, aBomHeader, lParentMaterial, aSelectedMaterials)

            SetQuantityCalculatorRecursively(aRequest.FormulaWorkbench.FormulationMaterial)
            QuantityCalculator.ResumeCalculations()
            TriggerCalculations(aRequest, CalculationsFor.All, True, Nothing)

            Return lParentMaterialReady
        End Function

        <StandardRolesAspect(UserRolesFWB.FWBCreateFormula)>
        Public Function CheckMaterialRefreshState(ByVal aSpecification As Decimal, ByVal aSpecificationVersion As Decimal) As MaterialRefreshPossibility Implements IFormulationMaterials.CheckMaterialRefreshState
            ' The latest version comes from the highest SP_VERSION, and First throws if the
            ' specification has no rows. Any mismatch counts as updatable, so for versions 3 and 5
            ' the result is IsUpdatable.
            Dim lLastSpVersion = Session.Context.RndvSp.Where(Function(lSp) lSp.SP = aSpecification).OrderByDescending(Function(x) x.SP_VERSION).First().SP_VERSION

            If lLastSpVersion = aSpecificationVersion Then
                Return MaterialRefreshPossibility.IsSameNotUpdatable
            Else
                Return MaterialRefreshPossibility.IsUpdatable
            End If
        End Function

        <StandardRolesAspect(UserRolesFWB.FWBCreateFormula)>
        Public Function RefreshVersion(aRequest As RequestFullDTO, aMaterialToRefreshId As Decimal, aSpecification As Decimal) As Dictionary(Of Decimal, FormulationMaterialDTO) Implements IFormulationMaterials.RefreshVersion

            ' The latest version is computed the same way as in CheckMaterialRefreshState, so both
            ' agree on what counts as current.
            Dim lLastVersion = Session.Context.RndvSp.Where(Function(lSp) lSp.SP = aSpecification).OrderByDescending(Function(x) x.SP_VERSION).First().SP_VERSION
            Dim lFormulationListLayout As FormulationLayoutDTO = aRequest.FormulaWorkbench.FormulationGridLayouts.FirstOrDefault(
                                                                    Function(x) x.LayoutType = LayoutType.FormulationList)

            ' A FormulationList layout is required because the replacement path creates and
            ' replaces materials against it.
            If lFormulationListLayout Is Nothing Then Throw New Exception("No grid layout found for Material Refresh.")

            Dim lMaterialToRefreshParent As FormulationMaterialDTO = Nothing
            Dim lMaterialToRefresh As FormulationMaterialDTO = Nothing
            ' Depth-first search from the root; the parent output stays Nothing when the root
            ' itself matches.
            FindMaterialAndParentById(aRequest.FormulaWorkbench.FormulationMaterial, Nothing, aMaterialToRefreshId, lMaterialToRefreshParent, lMaterialToRefresh)

            Dim lCurrentMaterialId = aRequest.FormulaWorkbench.FormulationMaterial.MaterialUniqueID

            ' If the target is the root, or shares the root's MaterialValue, a whole new root is
            ' built at the latest version and returned keyed by the old root ID.
            If lCurrentMaterialId = aMaterialToRefreshId Or aRequest.FormulaWorkbench.FormulationMaterial.MaterialValue = lMaterialToRefresh.MaterialValue Then
                'replace the oldSp with the newSp
                Dim lNewMaterial = CreateMaterial(aRequest, aSpecification, lLastVersion, Nothing, -1D)
                Return New Dictionary(Of Decimal, FormulationMaterialDTO) From {{lCurrentMaterialId, lNewMaterial}}
            Else
                'create the new sp as children of the parent of the oldSP
                Dim lMaterialsToRefresh As List(Of FormulationMaterialDTO) = GetMaterialsToRefresh(aRequest.FormulaWorkbench.FormulationMaterial.Children,
                                                                                                          lMaterialToRefresh.MaterialValue)
                Return GetReplacedMaterials(lMaterialsToRefresh, aRequest, aSpecification, lLastVersion, lFormulationListLayout)
            End If

        End Function

        ''' <summary>
        ''' Removes the material's audit, price, rolled-up component, component and the two
        ''' property-set collections from the context. The RndvFmMat row itself is not removed here.
        ''' </summary>
        Public Sub RemoveAllChildEntities(aMaterial As RndvFmMat) Implements IFormulationMaterials.RemoveAllChildEntities
            Session.Context.RndvFmMatAu.RemoveRange(aMaterial.RndvFmMatAu)
            Session.Context.RndvFmMatPrice.RemoveRange(aMaterial.RndvFmMatPrice)
            Session.Context.RndvFmRolledupComp.RemoveRange(aMaterial.RndvFmRolledupComp)
            Session.Context.RndvFmComp.RemoveRange(aMaterial.RndvFmComp)
            Session.Context.RndvFmCPs.RemoveRange(aMaterial.RndvFmCPs)
            Session.Context.RndvFmPs.RemoveRange(aMaterial.RndvFmPs)
        End Sub

        ''' <summary>
        ''' Recursion stops at a match, so matches nested under a matching material are not
        ''' collected. For example, if A has value X and its child B also has X, only A is returned.
        ''' </summary>
        Private Function GetMaterialsToRefresh(aMaterialsList As List(Of FormulationMaterialDTO), aMaterialValue As String) As List(Of FormulationMaterialDTO)
            Dim lUpdatedList = New List(Of FormulationMaterialDTO)
            For Each lMaterial In aMaterialsList
                If lMaterial.MaterialValue = aMaterialValue Then
                    lUpdatedList.Add(lMaterial)
                Else
                    lUpdatedList.AddRange(GetMaterialsToRefresh(lMaterial.Children, aMaterialValue))
                End If
            Next

            Return lUpdatedList
        End Function

        Private Function GetReplacedMaterials(aMaterialsToRefresh As List(Of FormulationMaterialDTO), aRequest As RequestFullDTO, aSpecification As Decimal, aLastVersion As Decimal, aFormulationListLayout As FormulationLayoutDTO) As Dictionary(Of Decimal, FormulationMaterialDTO)
            Dim lUpdatedMaterials = New Dictionary(Of Decimal, FormulationMaterialDTO)
            For Each lMaterialSp In aMaterialsToRefresh
                ' Each new material is created at the latest version, with the old material passed
                ' in as context.
                Dim lNewMaterial = CreateMaterial(aRequest.ID.Value, aSpecification, aLastVersion, aFormulationListLayout,
                                        Nothing, aRequest.FormulaWorkbench.FormulationBomHeader, lMaterialSp)
                Dim lFoundMaterialParent As FormulationMaterialDTO = Nothing
                Dim lFoundMaterial As FormulationMaterialDTO = Nothing
                ' The old material is located again by ID for each item, since earlier
                ' replacements in this loop have already changed the tree.
                FindMaterialAndParentById(aRequest.FormulaWorkbench.FormulationMaterial, Nothing, lMaterialSp.MaterialUniqueID, lFoundMaterialParent, lFoundMaterial)
                ' Replacement happens only when both the new material and its tree position exist.
                ' Otherwise the tree is left unchanged for that item.
                If lNewMaterial IsNot Nothing AndAlso lFoundMaterial IsNot Nothing Then
                    ReplaceMaterial(aRequest, aFormulationListLayout, lFoundMaterialParent, lFoundMaterial, lNewMaterial, True, False)
                End If

                ' An entry is added even when creation returned Nothing. Dictionary.Add throws if
                ' the same ID appears twice in the list.
                lUpdatedMaterials.Add(lMaterialSp.MaterialUniqueID, lNewMaterial)
            Next

            Return lUpdatedMaterials
        End Function

        Private Sub FindMaterialAndParentById(aFormulationMaterial As FormulationMaterialDTO, aFormulationMaterialParent As FormulationMaterialDTO, aMaterialUniqueId As Decimal, ByRef aFoundMaterialParent As FormulationMaterialDTO, ByRef aFoundMaterial As FormulationMaterialDTO)
            ' The first match wins: once aFoundMaterial is set, every later recursive call returns
            ' at once. Exit Sub leaves only the current call, so sibling loops still run but do
            ' nothing.
            If aFoundMaterial Is Nothing Then
                If aFormulationMaterial.MaterialUniqueID = aMaterialUniqueId Then
                    aFoundMaterial = aFormulationMaterial
                    aFoundMaterialParent = aFormulationMaterialParent
                    Exit Sub
                Else
                    For Each lMaterial In aFormulationMaterial.Children
                        FindMaterialAndParentById(lMaterial, aFormulationMaterial, aMaterialUniqueId, aFoundMaterialParent, aFoundMaterial)
                    Next
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace

' Computes the derived quantities of a formulation material tree: rolled-up, relative and rescaled
' quantities, make-up balancing, parameter contributions, rolled-up component lists and rolled-up
' prices. Most entry points first climb to the root through Parent links, then recurse down so
' that children are finished before their parent uses their results. Two flags held in the session
' cache, CalculationsEnabled and CalculationInProcess, control the work. Every quantity entry
' point checks them, and a running batch sets CalculationInProcess so that nested calls return at
' once. Price recalculation follows the same post-order walk, either over prices stored on each
' material or over a shared list keyed by material.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.Common.Configuration
Imports RnD.Common.Configuration.Sections
Imports RnD.BusinessLayer.Interfaces

Namespace Formulation
  ''' <summary>
  ''' The guard flags live in the session cache rather than in fields, so every instance created
  ''' over the same session shares one enabled/in-process state.
  ''' </summary>
  Public Class FormulationQuantityCalculations
    Inherits QuantityCalculatorBase(Of FormulationMaterialDTO)
    Implements IFormulationQuantityCalculations

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(FormulationQuantityCalculations))

    ''' <summary>
    ''' Nothing means the configuration has not been read yet; after the first read this holds True
    ''' or False for the rest of the instance's life.
    ''' </summary>
    Private mUseOldCalculationMethodForParameters As Boolean? = Nothing

    Private ReadOnly Property UseOldCalculationMethodForParameters As Boolean
      Get
        ' The setting is read lazily and only once. A missing configuration section, or any
        ' exception while reading it, is stored as False, which selects the newer parameter
        ' calculation.
        If Not mUseOldCalculationMethodForParameters.HasValue Then
          Try
            Dim lConfig As RnDSuiteConfigSection = RnDSuiteConfiguration.ReadConfiguration()
            If lConfig IsNot Nothing AndAlso lConfig.FormulaWorkbench IsNot Nothing AndAlso lConfig.FormulaWorkbench.Calculations IsNot Nothing Then
              mUseOldCalculationMethodForParameters = lConfig.FormulaWorkbench.Calculations.UseOldCalculationMethodForParameters
            Else
              mUseOldCalculationMethodForParameters = False
            End If
          Catch ex As Exception
            mUseOldCalculationMethodForParameters = False
          End Try
        End If
        Return mUseOldCalculationMethodForParameters.Value
      End Get
    End Property

    Private mComponentDeclaration As IComponentDeclaration

    Private ReadOnly Property ComponentDeclaration As IComponentDeclaration
      Get
        ' Created on first use from a container built over this instance's session, so leaf-only
        ' trees never create it.
        If mComponentDeclaration Is Nothing Then
          mComponentDeclaration = New RnD.BusinessLayer.EF.Factory.BelmebexIoCContainer(mSession).Instance.ComponentDeclaration
        End If
        Return mComponentDeclaration
      End Get
    End Property

    ''' <summary>
    ''' A normal GCHandle to this instance, allocated in the constructor. GetPointer turns it into
    ''' an IntPtr that GCHandle.FromIntPtr can map back to this object, and the instance stays
    ''' reachable while the handle is allocated.
    ''' </summary>
    Private ReadOnly mPointerHandle As GCHandle

    Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
      MyBase.New(aSession)
      mPointerHandle = GCHandle.Alloc(Me)
    End Sub

    ''' <summary>
    ''' Re-entrancy guard in the session cache. While it is True, the quantity entry points of this
    ''' class return without doing any work.
    ''' </summary>
    Public Overrides Property CalculationInProcess As Boolean
      Get
        Return mSession.Cache.FWBCalculationInProcess
      End Get
      Set(value As Boolean)
        mSession.Cache.FWBCalculationInProcess = value
      End Set
    End Property

    Public Overrides Property CalculationsEnabled As Boolean
      Get
        Return mSession.Cache.FWBCalculationsEnabled
      End Get
      Set(value As Boolean)
        mSession.Cache.FWBCalculationsEnabled = value
      End Set
    End Property

    ''' <summary>
    ''' Recalculates the whole tree from its root, whatever node was passed in. The root is looked
    ''' up before the guards are checked.
    ''' </summary>
    Public Sub CalculateAllMaterialQuantities(aResultMat As FormulationMaterialDTO) Implements IFormulationQuantityCalculations.CalculateAllMaterialQuantities
      Dim lRootResultMat As FormulationMaterialDTO = GetRootMaterial(aResultMat)

      If CalculationInProcess Then Return
      If CalculationsEnabled Then
        ' Setting the flag around the three passes makes any entry point reached during them
        ' return early instead of starting a nested recalculation. The passes run rolled-up, then
        ' relative, then rescaled.
        CalculationInProcess = True
        CalculateMaterialRolledUpQuantities(lRootResultMat, True)
        CalculateRelativeQuantities(lRootResultMat, True)
        CalculateReScaledQuantities(lRootResultMat)
        CalculationInProcess = False
      End If
    End Sub

    ''' <summary>
    ''' Makes the children add up to the parent's rolled-up quantity by letting the make-up child
    ''' absorb the gap. For example, with a parent rolled-up quantity of 100 and children 30, 50 and
    ''' a make-up child of 15, the sum is 95 and the gap is 5, so the make-up child becomes 20.
    ''' </summary>
    Public Sub AdjustMakeUpMaterial(aMaterial As FormulationMaterialDTO) Implements IFormulationQuantityCalculations.AdjustMakeUpMaterial
      If aMaterial Is Nothing Then Return
      If CalculationInProcess Then Return
      If CalculationsEnabled = False Then Return
      ' Without a child flagged as make-up, nothing is balanced and no quantity changes.
      Dim lMakeUpMaterial As FormulationMaterialDTO = GetMakeUpMaterial(aMaterial)
      If lMakeUpMaterial Is Nothing Then Return

      ' The sum includes the make-up child itself, so the result is added to its current quantity
      ' rather than replacing it.
      Dim lSum As Double = 0
      For Each lChild In aMaterial.Children
        lSum += lChild.Quantity
      Next
      Dim lNewMakeUpQty As Double = aMaterial.RolledupQuantity - lSum

      ' The flag is held only around the assignment, so anything reacting to the changed quantity
      ' that checks it returns early instead of recalculating mid-adjustment.
      CalculationInProcess = True
      lMakeUpMaterial.Quantity = lMakeUpMaterial.Quantity + lNewMakeUpQty
      CalculationInProcess = False
    End Sub

    ''' <summary>
    ''' Reacts to a change in one material by rebalancing its parent's make-up child. It then
    ''' recalculates from the parent downward only, not from the root, passing False where the full
    ''' recalculation passes True.
    ''' </summary>
    Public Sub OnAfterChangeMaterialQuantity(aResultMat As FormulationMaterialDTO) Implements IFormulationQuantityCalculations.OnAfterChangeMaterialQuantity
      If aResultMat Is Nothing Then Return
      If CalculationInProcess Then Return
      If CalculationsEnabled() = False Then Return
      ' A root material (ParentUniqueId 0 or no Parent object) has no siblings to rebalance, so
      ' nothing happens.
      If aResultMat.ParentUniqueId = 0 Then Return
      If aResultMat.Parent Is Nothing Then Return

      ' This must run before the flag is set below, because AdjustMakeUpMaterial returns
      ' immediately while CalculationInProcess is True.
      Call AdjustMakeUpMaterial(aResultMat.Parent)

      CalculationInProcess = True
      CalculateMaterialRolledUpQuantities(aResultMat.Parent, False)
      CalculateRelativeQuantities(aResultMat.Parent, False)
      CalculateReScaledQuantities(aResultMat.Parent)
      CalculationInProcess = False
    End Sub

    ''' <summary>
    ''' Turns a percentage of the parent into an absolute quantity: the new quantity is relative /
    ''' 100 × the parent's rolled-up quantity. With no parent, 100 is assumed, so relative 25 gives
    ''' 25; with a parent rolled-up of 200 it gives 50. When calculations are disabled the current
    ''' quantity is returned unchanged.
    ''' </summary>
    Public Function GetNewMaterialQtyFromNewRelativeQty(aCurMaterialQty As Double, aNewRelativeQuantity As Double, aCurParentMaterial As FormulationMaterialDTO) As Double Implements IFormulationQuantityCalculations.GetNewMaterialQtyFromNewRelativeQty
      If CalculationsEnabled = False Then Return aCurMaterialQty

      Dim lCurParentMaterialQty As Double = 100
      If aCurParentMaterial IsNot Nothing Then lCurParentMaterialQty = Convert.ToDouble(aCurParentMaterial.RolledupQuantity, CultureInfo.InvariantCulture)
      Return aNewRelativeQuantity / 100 * lCurParentMaterialQty
    End Function

    ''' <summary>
    ''' The inverse step on the rescaled level: relative = rescaled × 100 / the parent's rescaled
    ''' quantity. For example, rescaled 30 under a parent rescaled at 120 gives 25. With no parent
    ''' the divisor is 100, so the value passes through unchanged. A parent rescaled quantity of 0
    ''' gives an infinite or NaN Double rather than an exception.
    ''' </summary>
    Public Function GetNewMaterialRelativeQtyFromNewRescaledQty(aCurMaterialRelativeQty As Double, aNewRescaledQuantity As Double, aCurParentMaterial As FormulationMaterialDTO) As Double Implements IFormulationQuantityCalculations.GetNewMaterialRelativeQtyFromNewRescaledQty
      If CalculationsEnabled = False Then Return aCurMaterialRelativeQty

      Dim lCurParentMaterialQty As Double = 100
      If aCurParentMaterial IsNot Nothing Then lCurParentMaterialQty = aCurParentMaterial.RescaledQuantity
      Dim lNewRelativeQty As Double = Convert.ToDouble(aNewRescaledQuantity * 100 / lCurParentMaterialQty, CultureInfo.InvariantCulture)

      Return lNewRelativeQty
    End Function

    Public Sub CalculateParameterQuantities(aMaterial As FormulationMaterialDTO) Implements IFormulationQuantityCalculations.CalculateParameterQuantities
      ' The passed material must have parameters of its own to start the pass, but the
      ' recalculation then covers the tree from its root.
      If CalculationsEnabled AndAlso aMaterial IsNot Nothing AndAlso aMaterial.Parameters IsNot Nothing AndAlso aMaterial.Parameters.Any() Then
        Dim lRootMaterial As FormulationMaterialDTO = GetRootMaterial(aMaterial)
        CalculateParameterQuantitiesRecursively(lRootMaterial, Nothing)
      End If
    End Sub

    Public Sub BuildRolledupFormulationComponentList(aMaterial As FormulationMaterialDTO) Implements IFormulationQuantityCalculations.BuildRolledupFormulationComponentList
      If CalculationsEnabled Then
        Dim lRootMaterial As FormulationMaterialDTO = GetRootMaterial(aMaterial)
        BuildRolledupFormulationComponentListRecursivelyBelmebex(lRootMaterial)
      End If
    End Sub

    ''' <summary>
    ''' Post-order walk: children are processed first so their ContributedQuantity is ready when
    ''' this material sums them. Only materials that have parameters are processed or descended
    ''' into, so the subtree under a parameterless material keeps its earlier values.
    ''' </summary>
    Private Sub CalculateParameterQuantitiesRecursively(aMaterial As FormulationMaterialDTO, aParentMaterial As FormulationMaterialDTO)
      If aMaterial Is Nothing Then
        Exit Sub
      End If

      If aMaterial.Parameters IsNot Nothing AndAlso aMaterial.Parameters.Any() Then
        For Each lMat As FormulationMaterialDTO In aMaterial.Children
          CalculateParameterQuantitiesRecursively(lMat, aMaterial)
        Next

        For Each lMatParam As FormulationParameterDTO In aMaterial.Parameters
          CalculateParameterRolledupQuantities(aMaterial, lMatParam)

          ' The old method uses a factor of 1. The new method scales by the parent's rolled-up
          ' quantity, or by this material's own Quantity at the root.
          Dim lFactorForContributedQuantity As Double = 1
          If Not UseOldCalculationMethodForParameters Then
            If aParentMaterial IsNot Nothing Then
              lFactorForContributedQuantity = aParentMaterial.RolledupQuantity
            Else
              lFactorForContributedQuantity = aMaterial.Quantity
            End If
          End If
          ' An explicit parameter quantity takes precedence. Otherwise the value rolled up from
          ' the children is used, and the new method divides the factor by this material's
          ' rolled-up quantity to turn the children's absolute contributions back into a per-unit
          ' value.
          If lMatParam.Quantity.HasValue Then
            lMatParam.ResolvedQuantity = lMatParam.Quantity
          Else
            lMatParam.ResolvedQuantity = lMatParam.RolledupQuantity
            If Not UseOldCalculationMethodForParameters Then
              'calculate the new factor depending on the parent rolledup quantity
              If aMaterial.RolledupQuantity <> 0 Then
                lFactorForContributedQuantity /= aMaterial.RolledupQuantity
              Else
                lFactorForContributedQuantity = 0
              End If
            End If

          End If
          ' Example with the new method and a derived value: relative 40, rolled-up parameter 8,
          ' own rolled-up 50 and parent rolled-up 200 give a factor of 200/50 = 4, so the
          ' contribution is 40 × 8 / 100 × 4 = 12.8. If ResolvedQuantity is Nothing, the nullable
          ' arithmetic yields Nothing, and the parent then skips this contribution.
          lMatParam.ContributedQuantity = aMaterial.RelativeQuantity * lMatParam.ResolvedQuantity / 100 * lFactorForContributedQuantity
        Next
      End If
    End Sub

    ''' <summary>
    ''' Follows Parent links upward, stopping at the first material whose ParentUniqueId is 0 or
    ''' whose Parent is not set. A Nothing input returns Nothing.
    ''' </summary>
    Private Shared Function GetRootMaterial(aResultMat As FormulationMaterialDTO) As FormulationMaterialDTO
      If aResultMat Is Nothing Then
        Return Nothing
      End If

      Dim lRes As FormulationMaterialDTO
      If aResultMat.ParentUniqueId <> 0 AndAlso aResultMat.Parent IsNot Nothing Then
        ' root material gesucht.. weiterlaufen
        lRes = GetRootMaterial(aResultMat.Parent)
      Else
        lRes = aResultMat
      End If
      Return lRes
    End Function

    ''' <summary>
    ''' The first child whose flag is exactly True wins; False and unset values are both skipped.
    ''' </summary>
    Private Shared Function GetMakeUpMaterial(aParentMaterial As FormulationMaterialDTO) As FormulationMaterialDTO
      If aParentMaterial Is Nothing Then
        Return Nothing
      End If

      For Each lChild In aParentMaterial.Children
        If lChild.IsMakeUp = RnD.Common.Enums.NullableBool.True Then
          Return lChild
        End If
      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Sums the contributions of each child's matching parameter, matched on both ParameterID and
    ''' Header, using only the first match per child. The total stays Nothing when no child supplies
    ''' a value, so "no data" stays distinct from 0.
    ''' </summary>
    Private Sub CalculateParameterRolledupQuantities(aResultMat As FormulationMaterialDTO, aMaterialParameter As FormulationParameterDTO)
      If aResultMat IsNot Nothing Then
        aMaterialParameter.RolledupQuantity = Nothing
        For Each lChild In aResultMat.Children
          Dim lChildParam As FormulationParameterDTO = lChild.Parameters.FirstOrDefault(Function(aParam) aParam.ParameterID = aMaterialParameter.ParameterID AndAlso aParam.Header = aMaterialParameter.Header)
          If lChildParam IsNot Nothing Then
            If lChildParam.ContributedQuantity.HasValue Then
              If Not aMaterialParameter.RolledupQuantity.HasValue Then aMaterialParameter.RolledupQuantity = 0
              aMaterialParameter.RolledupQuantity += lChildParam.ContributedQuantity.Value
            End If
          End If
        Next
      End If
    End Sub

    Private Sub BuildRolledupFormulationComponentListRecursivelyBelmebex(ByRef aMaterial As FormulationMaterialDTO)
      If aMaterial Is Nothing Then Return

      ' Post-order, so each child's list is rebuilt before this level's list is built.
      If aMaterial.Children.Any() Then
        For Each lChildMaterial In aMaterial.Children
          BuildRolledupFormulationComponentListRecursivelyBelmebex(lChildMaterial)
        Next
      End If

      ' Leaves carry no rolled-up components; their list is emptied in place.
      If aMaterial.Children.Any() = False Then
        aMaterial.RolledupComponents.Clear()
        Return
      End If

      ' The component declaration works out this level's rolled-up components from the material.
      Dim lListOfBelmebexRolledupComponents As List(Of RnD.BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO) = ComponentDeclaration.BuildFormulationRolledupComponentsForLevel(aMaterial)

      Dim lFormulationComponentDTOsList = New List(Of FormulationComponentDTO)
      ' Each component is mapped twice: first the Belmebex component to FormulationComponentDTO,
      ' then to FormulationRolledupComponentDTO. The list is replaced rather than cleared.
      Dim lListOfFormulationComponentDTO As List(Of FormulationComponentDTO) = RnD.BusinessLayer.EF.Common.CustomMapper.Map(lListOfBelmebexRolledupComponents, lFormulationComponentDTOsList)

      aMaterial.RolledupComponents = New List(Of FormulationRolledupComponentDTO)
      For Each lRolledupComponentToAdd As FormulationComponentDTO In lListOfFormulationComponentDTO
        Dim lRolledupComponentDtoToAdd = New FormulationRolledupComponentDTO
        Dim lNewRolledupComponentDTO As FormulationRolledupComponentDTO = RnD.BusinessLayer.EF.Common.CustomMapper.Map(lRolledupComponentToAdd, lRolledupComponentDtoToAdd)
        aMaterial.RolledupComponents.Add(lNewRolledupComponentDTO)

      Next

    End Sub

    ''' <summary>
    ''' Recalculates, for each price already present on this material, that price type and plant
    ''' across this material's subtree. It starts here rather than at the root, and no change list
    ''' is collected.
    ''' </summary>
    Public Sub CalculatePriceQuantities(aResultMat As FormulationMaterialDTO) Implements IFormulationQuantityCalculations.CalculatePriceQuantities
      If CalculationsEnabled = False Then Return
      If aResultMat Is Nothing Then Return
      If aResultMat.Prices Is Nothing OrElse aResultMat.Prices.Count = 0 Then Return

      For Each lPriceObject In aResultMat.Prices
        Dim lFormulationPriceIdentifier As New FormulationPriceIdentifier() With {
            .PriceType = lPriceObject.PriceType,
            .PlantLO = lPriceObject.PlantLO,
            .IsDynamic = lPriceObject.IsDynamic,
            .DynamicPlant = lPriceObject.DynamicPlant
        }
        Call RecalculatePrices(lFormulationPriceIdentifier, aResultMat, Nothing, Nothing)
      Next
    End Sub


    ''' <summary>
    ''' Called by Price Screen to update Prices
    ''' </summary>
    ''' <param name="aFormulationPriceIdentifier"></param>
    ''' <param name="aFormulationMaterial"></param>
    ''' <param name="aListOfChanges">returns a list of changed prices</param>
    Public Sub CalculatePriceQuantities(aFormulationPriceIdentifier As FormulationPriceIdentifier, aFormulationMaterial As FormulationMaterialDTO, aListOfChanges As List(Of FormulationPriceCalculationResultDTO)) Implements IFormulationQuantityCalculations.CalculatePriceQuantities
      If CalculationsEnabled = False Then Return
      ' Unlike the overload above, this climbs to the root and reports a result for every material
      ' in the tree through aListOfChanges.
      Dim lRootResultMat As FormulationMaterialDTO = GetRootMaterial(aFormulationMaterial)
      Call RecalculatePrices(aFormulationPriceIdentifier, lRootResultMat, Nothing, aListOfChanges)
    End Sub

    ''' <summary>
    ''' Called by PriceHeader
    ''' </summary>
    ''' <param name="aPriceHeader"></param>
    ''' <param name="aMaterial"></param>
    ''' <param name="aParentMaterial"></param>
    ''' <param name="aListOfPrices"></param>
    Public Sub CalculatePriceQuantities(aPriceHeader As RnD.BusinessLayer.Interfaces.Model.PriceHeaderDTO, aMaterial As MaterialWithChildsDTO, aParentMaterial As MaterialWithChildsDTO, aListOfPrices As List(Of FormulationPriceDTO)) Implements IFormulationQuantityCalculations.CalculatePriceQuantities
      ' Works on a separate material tree whose prices are kept in aListOfPrices rather than on
      ' the materials themselves.
      If CalculationsEnabled = False Then Return
      RecalculatePrices(aPriceHeader, aMaterial, aParentMaterial, aListOfPrices)
    End Sub

    Public Function GetPointer() As IntPtr Implements IFormulationQuantityCalculations.GetPointer
      Return GCHandle.ToIntPtr(mPointerHandle)
    End Function

    Private Function RecalculatePrices(aFormulationPriceIdentifier As FormulationPriceIdentifier, aFormulationMaterial As FormulationMaterialDTO, aParentMaterial As FormulationMaterialDTO, aListOfChanges As List(Of FormulationPriceCalculationResultDTO)) As FormulationPriceCalculationResultDTO
      ' The effective plant is DynamicPlant for dynamic prices and PlantLO otherwise. The price
      ' lookup below applies the same rule to each stored price, and lFormPrice is Nothing when
      ' this material has no matching price.
      Dim lPlantId As Decimal? = If(aFormulationPriceIdentifier.IsDynamic, aFormulationPriceIdentifier.DynamicPlant, aFormulationPriceIdentifier.PlantLO)
      'Get the specific price details from Interface for each level 
      'Call the function that will unroll both alternative bom and formulation materials and build rolledup formulation components
      'Call the function that will calculate rolledup material prices from formulation components
      Dim lFormPrice As FormulationPriceDTO = aFormulationMaterial.Prices.FirstOrDefault(Function(x) x.PriceType = aFormulationPriceIdentifier.PriceType AndAlso If(x.IsDynamic, x.DynamicPlant, x.PlantLO) = lPlantId)

      ' All three prices start as Nothing; each child's result is added into them before this
      ' material's own calculation runs.
      Dim lRolledupPriceHeaderResult As New FormulationPriceCalculationResultDTO() With {
          .MaterialUniqueID = aFormulationMaterial.MaterialUniqueID,
          .PlantLO = aFormulationPriceIdentifier.PlantLO,
          .PriceType = aFormulationPriceIdentifier.PriceType,
          .IsDynamic = aFormulationPriceIdentifier.IsDynamic,
          .DynamicPlant = aFormulationPriceIdentifier.DynamicPlant,
          .ContributedPrice = Nothing,
          .RolledupPrice = Nothing,
          .ResolvedPrice = Nothing
      }

      If aFormulationMaterial.Children.Count > 0 Then
        For Each lMat In aFormulationMaterial.Children
          Dim lChildPriceCalc As FormulationPriceCalculationResultDTO = RecalculatePrices(aFormulationPriceIdentifier, lMat, aFormulationMaterial, aListOfChanges)
          AddToParentPriceRolledup(lRolledupPriceHeaderResult, lChildPriceCalc)
        Next

        ' The Boolean tells the price calculation whether the material has children, so roll-up
        ' results are included only for non-leaf materials.
        DoPriceCalculations(aFormulationMaterial, lFormPrice, aParentMaterial, True, lRolledupPriceHeaderResult, UseQuantity.Rolledup)
      Else
        DoPriceCalculations(aFormulationMaterial, lFormPrice, aParentMaterial, False, lRolledupPriceHeaderResult, UseQuantity.Rolledup)
      End If

      ' Results are appended after the whole subtree, so the list is in post-order with the root
      ' last.
      If aListOfChanges IsNot Nothing Then
        aListOfChanges.Add(lRolledupPriceHeaderResult)
      End If
      Return lRolledupPriceHeaderResult
    End Function

    ''' <summary>
    ''' The price is looked up by MaterialUniqueID alone, because the list is assumed to hold one
    ''' price header. A missing entry is created empty from the header and filled with its
    ''' identifying fields.
    ''' </summary>
    Private Function RecalculatePrices(aPriceHeaderDTO As RnD.BusinessLayer.Interfaces.Model.PriceHeaderDTO, aMaterial As MaterialWithChildsDTO, aParentMaterial As MaterialWithChildsDTO, aListOfPrices As List(Of FormulationPriceDTO)) As FormulationPriceDTO
      Dim lMaterialUniqueID As Decimal = aMaterial.MaterialUniqueID

      'Get the specific price details from Interface for each level 
      'Call the function that will unroll both alternative bom and formulation materials and build rolledup formulation components
      'Call the function that will calculate rolledup material prices from formulation components
      Dim lMatPrice As FormulationPriceDTO = aListOfPrices.FirstOrDefault(Function(x) x.MaterialUniqueID.Equals(lMaterialUniqueID))

      Dim lAddToList As Boolean = False
      If lMatPrice Is Nothing Then
        lMatPrice = FormulationPriceHelpers.GetAnEmptyFormulationPriceBasedOnAPriceDTO(aPriceHeaderDTO)
        lMatPrice.MaterialUniqueID = lMaterialUniqueID
        lMatPrice.PriceTypeDescription = aPriceHeaderDTO.PriceTypeDescription
        lMatPrice.PlantContext = aPriceHeaderDTO.PlantContext
        lMatPrice.PlantLO = aPriceHeaderDTO.PlantLO
        lMatPrice.PriceType = aPriceHeaderDTO.PriceType
        lAddToList = True
      End If

      ' Children may be Nothing here; such a material is treated as a leaf.
      If aMaterial.Children IsNot Nothing AndAlso aMaterial.Children.Any() Then
        For Each lMat In aMaterial.Children
          Dim lChildPrice As FormulationPriceDTO = RecalculatePrices(aPriceHeaderDTO, lMat, aMaterial, aListOfPrices)
          AddToParentPriceRolledup(lMatPrice, lChildPrice)
        Next

        DoPriceCalculations(aMaterial, lMatPrice, aParentMaterial, True, lMatPrice, UseQuantity.Rolledup)
      Else
        DoPriceCalculations(aMaterial, lMatPrice, aParentMaterial, False, lMatPrice, UseQuantity.Rolledup)
      End If

      ' New entries are added only after their calculation, so a child's new entry comes before
      ' its parent's. Existing entries are updated in place.
      If lAddToList = True Then
        aListOfPrices.Add(lMatPrice)
      End If

      Return lMatPrice
    End Function
  End Class
End Namespace

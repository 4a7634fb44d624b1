' Recalculates quantities and prices for a formulation builder grid, where each column is one
' formulation and each row holds that formulation's cell for one material. Every public entry
' point follows the same path: it turns the cells of one column into CalculationsData nodes, links
' them into a tree through ParentUniqueId, and adjusts the rescaled quantities for the edit that
' happened (add, value change, remove or move). It then derives relative quantities and quantities
' from the rescaled values and rolls prices up from the leaves. The two calculation flags live in
' the session cache rather than in this object, so they are shared by everything using the same
' session.
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common
Imports RnD.Model.EF

Public Class FormulationBuilderQuantityCalculations
	Inherits QuantityCalculatorBase(Of CalculationsData)

	Implements IFormulationBuilderQuantityCalculations

       Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(FormulationBuilderQuantityCalculations))

	Public Sub New(aSession As ISession(Of RnDConnection))
		MyBase.New(aSession)
	End Sub


       Public Overrides Property CalculationInProcess As Boolean
           Get
               ' Reads through mSession.Cache, but the setter casts mSession to
               ' IBusinessLayerSession first, so the session passed to the constructor must
               ' implement that interface or setting the flag throws.
               Return mSession.Cache.FBCalculationInProcess
           End Get
           Set(value As Boolean)
			CType(mSession, IBusinessLayerSession).Cache.FBCalculationInProcess = value
           End Set
       End Property

       Public Overrides Property CalculationsEnabled As Boolean
           Get
               Return mSession.Cache.FBCalculationsEnabled
           End Get
           Set(value As Boolean)
			CType(mSession, IBusinessLayerSession).Cache.FBCalculationsEnabled = value
           End Set
       End Property

	''' <summary>
	''' Post-order recursion: each child's price result is computed first and folded into lResult,
	''' then the material's own price is worked out from its rescaled quantity. The flag tells
	''' DoPriceCalculations whether lResult already holds rolled-up child prices.
	''' </summary>
	Public Function CalculatePrices(aMaterial As CalculationsData, aParentMaterial As CalculationsData) As FormulationPriceCalculationResultDTO Implements IFormulationBuilderQuantityCalculations.CalculatePrices
		Dim lResult As New FormulationPriceCalculationResultDTO With {
				.ContributedPrice = Nothing,
				.RolledupPrice = Nothing,
				.ResolvedPrice = Nothing
		}

		If aMaterial.Children.Count > 0 Then
			For Each lChild In aMaterial.Children
				Dim lChildResult = CalculatePrices(lChild, aMaterial)
				AddToParentPriceRolledup(lResult, lChildResult)
			Next

               DoPriceCalculations(aMaterial, aMaterial, aParentMaterial, True, lResult, UseQuantity.Rescaled)
   		Else
               DoPriceCalculations(aMaterial, aMaterial, aParentMaterial, False, lResult, UseQuantity.Rescaled)
		End If

		Return lResult
	End Function

       Public Sub CalculatePrices(aMaterials As List(Of FormulationBuilderRowDTO), aIndex As Integer, Optional aFormulations As List(Of FormulationBuilderColumnDTO) = Nothing)
           If aMaterials.Count = 0 Then
               Exit Sub
           End If

           ' The null-conditional index gives Nothing when no formulation list is passed, so the
           ' root must then be a cell with ParentUniqueId 0. Only cells with a rescaled quantity
           ' take part, so rows that are empty in this column are left out of the tree.
           Dim lHierarchy = CreateCellsListAndBuildHierarchy(aFormulations?(aIndex), aMaterials.Select(Function(lMaterial) lMaterial.Cells(aIndex)).ToList(), True)
           If lHierarchy Is Nothing Then
               Exit Sub
           End If
           Dim lFormulation = lHierarchy.Item1
           Dim lCells = lHierarchy.Item2

		CalculatePrices(lFormulation, Nothing)
       End Sub

       Public Sub CalculatePrices(aBuilder As FormulationBuilderDTO)
           ' Each formulation column is priced on its own tree, using the row cells at the same
           ' index.
           For i = 0 To aBuilder.Formulations.Count - 1
               CalculatePrices(aBuilder.Materials, i, aBuilder.Formulations)
           Next
       End Sub

       Public Sub OnMaterialAdd(aMaterials As List(Of FormulationBuilderRowDTO), aAddedMaterial As Decimal, aFormulations As List(Of FormulationBuilderColumnDTO),
                                Optional aOnlyLast As Boolean = False)
           If aMaterials.Count = 0 Then
               Exit Sub
           End If
           Dim lMaterial = aMaterials.FirstOrDefault(Function(x) x.id = aAddedMaterial)
           If lMaterial Is Nothing Then
               Exit Sub
           End If

           ' With aOnlyLast only the last column is recalculated, and only in that case are
           ' rescaled quantities rebuilt from a root value of 100. The other columns keep their
           ' rescaled values and get rolled-up and relative quantities only.
           For lCurrentFormulationIndex = If(aOnlyLast, lMaterial.Cells.Count - 1, 0) To lMaterial.Cells.Count - 1
               Dim lHierarchy = CreateCellsListAndBuildHierarchy(aFormulations(lCurrentFormulationIndex), aMaterials.Select(Function(lRow) lRow.Cells(lCurrentFormulationIndex)).ToList())
               If lHierarchy Is Nothing Then
                   Continue For
               End If

               Dim lFormulation = lHierarchy.Item1
               Dim lCells = lHierarchy.Item2

               CalculatBaseQuantities(lFormulation, aOnlyLast)
               CalculatePrices(lFormulation, Nothing)
           Next
       End Sub

       Public Function OnMaterialTriggerCalculations(aCalculationParameters As FormulationBuilderTriggerCalculationsParameters) As FormulationBuilderResultDTO
           Dim lReturn = New FormulationBuilderResultDTO()

           ' No formulation root is added here, so the given cells must include one with
           ' ParentUniqueId 0.
           Dim lHierarchy = CreateCellsListAndBuildHierarchy(Nothing, aCalculationParameters.Cells)
		If lHierarchy Is Nothing Then
			Return lReturn
		End If

		Dim lFormulation = lHierarchy.Item1
           Dim lCells = lHierarchy.Item2

           Dim lTrigger = lCells.FirstOrDefault(Function(x) x.MaterialUniqueId = aCalculationParameters.MaterialUniqueId)
           If lTrigger Is Nothing Then
               Log.Error("Calculations failed, returning empty results. Cannot find the modified material.")
               Return lReturn
           End If

           ' Difference will be negative if modification was done from portion
           ' positive if modification was done from relative
           AlignParentRescaledQuantities(lTrigger, lTrigger.RescaledQuantity - aCalculationParameters.NewValue)

           For Each lChild In lTrigger.Children
               ' If rolledup quantites are already relative 100 then keep this rescaled quantity values
               ' otherwise recalculate them
               If Not IsRolledupRelative100(lTrigger) Then
                   CalculatBaseQuantities(lTrigger, False)
               End If

               ' Pushes the trigger's new rescaled value down its subtree in proportion to the
               ' existing relative quantities.
               RescaleQuantityDown(lChild)
           Next

           ' Relative quantities and quantities across the whole tree are rebuilt from the
           ' adjusted rescaled values before pricing, because prices are calculated from rescaled
           ' quantities.
           RecalculateQuantitiesBasedOnRescaledQty(lFormulation)
           CalculatePrices(lFormulation, Nothing)

           lReturn.Results = lCells

           Return lReturn
       End Function

       Public Function OnMaterialRemoveSingle(aCells As List(Of FormulationBuilderQuantitiesAndIdentifiers), aOldValue As Double, aRemovedMaterial As CalculationsData) _
           As FormulationBuilderResultDTO

           Dim lReturn = New FormulationBuilderResultDTO()

           Dim lHierarchy = CreateCellsListAndBuildHierarchy(Nothing, aCells)
           If lHierarchy Is Nothing Then
               Return lReturn
           End If

           Dim lFormulation = lHierarchy.Item1
           Dim lCells = lHierarchy.Item2
           ' If only root material remained clear all values
           If RemainedOnlyRootMaterial(lCells) Then
               lReturn.Results = lCells
               Return lReturn
           End If

           ' First throws if no remaining cell is the removed material's parent, so the removed
           ' material's row must already be absent from aCells while its parent is still present.
           Dim lParent = lCells.First(Function(x) x.MaterialUniqueId = aRemovedMaterial.ParentUniqueId)

           ' Takes the removed material's old rescaled value off its parent, and each higher
           ' ancestor is re-summed from its children.
           AlignParentRescaledQuantities(lParent, aOldValue)

           RecalculateQuantitiesBasedOnRescaledQty(lFormulation)
           CalculatePrices(lFormulation, Nothing)

           lReturn.Results = lCells

           Return lReturn
       End Function

       Public Function OnMaterialRemove(aMaterials As List(Of FormulationBuilderRowDTO), aFormulations As List(Of FormulationBuilderColumnDTO), aRemovedValues As List(Of Double),
                                        aRemovedMaterial As FormulationBuilderRowDTO) As FormulationBuilderResultForAllDTO
           Dim lReturn = New FormulationBuilderResultForAllDTO()

           For lCurrentFormulationIndex = 0 To aFormulations.Count - 1
               ' Columns where the removed material had no value need no recalculation and produce
               ' no result entry.
               If aRemovedValues(lCurrentFormulationIndex) = 0 Then
                   Continue For
               End If

               Dim lHierarchy = CreateCellsListAndBuildHierarchy(aFormulations(lCurrentFormulationIndex), aMaterials.Select(Function(lMaterial) lMaterial.Cells(lCurrentFormulationIndex)).ToList(), True)
               If lHierarchy Is Nothing Then
                   ' A column without a root ends the loop and returns only the results gathered
                   ' so far; later columns are not processed.
                   Return lReturn
               End If

               Dim lFormulation = lHierarchy.Item1
               Dim lCells = lHierarchy.Item2
               ' If only root material remained clear all values
               If RemainedOnlyRootMaterial(lCells) Then
                   lReturn.Results.Add(New Tuple(Of Decimal, IEnumerable(Of CalculationsResult))(lCurrentFormulationIndex, lCells))
                   Continue For
               End If

               Dim lParent = lCells.First(Function(x) x.MaterialUniqueId = aRemovedMaterial.Cells(lCurrentFormulationIndex).ParentUniqueId)

			AlignParentRescaledQuantities(lParent, aRemovedValues(lCurrentFormulationIndex))

			RecalculateQuantitiesBasedOnRescaledQty(lFormulation)
			CalculatePrices(lFormulation, Nothing)

			lReturn.Results.Add(New Tuple(Of Decimal, IEnumerable(Of CalculationsResult))(lCurrentFormulationIndex, lCells))
		Next

		Return lReturn
	End Function

	Public Function OnMaterialMove(aMaterials As List(Of FormulationBuilderRowDTO), aFormulations As List(Of FormulationBuilderColumnDTO)) As FormulationBuilderResultForAllDTO
		Dim lReturn = New FormulationBuilderResultForAllDTO()

		For lCurrentFormulationIndex = 0 To aFormulations.Count - 1
			Dim lHierarchy = CreateCellsListAndBuildHierarchy(aFormulations(lCurrentFormulationIndex), aMaterials.Select(Function(lRow) lRow.Cells(lCurrentFormulationIndex)).ToList(), True)
			If lHierarchy Is Nothing Then
				Return lReturn
			End If

			Dim lFormulation = lHierarchy.Item1
			Dim lCells = lHierarchy.Item2
			' If only root material remained clear all values
			If RemainedOnlyRootMaterial(lCells) Then
				lReturn.Results.Add(New Tuple(Of Decimal, IEnumerable(Of CalculationsResult))(lCurrentFormulationIndex, lCells))
				Continue For
			End If

			' After a move, each parent's rescaled value is re-summed bottom-up from its new
			' children, so leaf values are kept and totals follow the new structure.
			RescaleQuantitiesOnMove(lFormulation)
			RecalculateQuantitiesBasedOnRescaledQty(lFormulation)
			CalculatePrices(lFormulation, Nothing)

			lReturn.Results.Add(New Tuple(Of Decimal, IEnumerable(Of CalculationsResult))(lCurrentFormulationIndex, lCells))
		Next

		Return lReturn
	End Function

       ''' <summary>
       ''' Returns the root and the flat list of every created node, or Nothing when no node has
       ''' ParentUniqueId 0. The root is the first such node in list order, which is why the
       ''' formulation is added before the cells. Nodes that cannot be reached from the root stay in
       ''' the list, but their Parent and Children are not set here.
       ''' </summary>
       Private Function CreateCellsListAndBuildHierarchy(aFormulation As FormulationBuilderQuantitiesAndIdentifiers, aCells As IEnumerable(Of FormulationBuilderQuantitiesAndIdentifiers),
                                                         Optional aCheckRescaledHasValue As Boolean = False) As Tuple(Of CalculationsData, List(Of CalculationsData))
		Dim lCells As New List(Of CalculationsData)

		' Add formulation as invisible formulation/material to have a root
		If aFormulation IsNot Nothing Then
			lCells.Add(New CalculationsData(aFormulation))
		End If

		For Each lCell In aCells
			If aCheckRescaledHasValue Then
				If lCell.RescaledQuantity.HasValue Then
					lCells.Add(New CalculationsData(lCell))
				End If
			Else
				lCells.Add(New CalculationsData(lCell))
			End If
		Next

		Dim lFormulation = lCells.FirstOrDefault(Function(x) x.ParentUniqueId = 0)
		If lFormulation Is Nothing Then
			Log.Error("Calculations failed, returning empty results. No root material found.")
			Return Nothing
		End If

           BuildCalculationsHierarchy(lFormulation, Nothing, lCells)

           Return New Tuple(Of CalculationsData, List(Of CalculationsData))(lFormulation, lCells)
       End Function

       ''' <summary>
       ''' A single remaining node is the root alone. It is reset to an empty state: rescaled 0,
       ''' relative 100, quantity 0, no price. The caller returns it as the result without any
       ''' further calculation.
       ''' </summary>
       Private Function RemainedOnlyRootMaterial(aCells As List(Of CalculationsData)) As Boolean
           If aCells.Count = 1 Then
               Dim lParent = aCells.First()
               lParent.RescaledQuantity = 0
               lParent.RelativeQuantity = 100
               lParent.Quantity = 0
               lParent.ContributedPrice = 0
               lParent.Price = Nothing

               Return True
           End If

           Return False
       End Function

       ''' <summary>
       ''' Recursive linking that rescans the full list for each node. ParentUniqueId links must
       ''' form a tree from the root, because a cycle would recurse without end.
       ''' </summary>
       Private Sub BuildCalculationsHierarchy(aCurrent As CalculationsData, aParent As CalculationsData, aCells As List(Of CalculationsData))
           aCurrent.Children = aCells.Where(Function(x) x.ParentUniqueId = aCurrent.MaterialUniqueId).ToList()
           aCurrent.Parent = aParent
           For Each lChild In aCurrent.Children
               BuildCalculationsHierarchy(lChild, aCurrent, aCells)
           Next
       End Sub

       ''' <summary>
       ''' Rolled-up quantities must be computed before relative quantities, which are derived from
       ''' them. When requested, the root is fixed at 100 so rescaled values come out as percentages
       ''' of the whole formulation.
       ''' </summary>
       Private Sub CalculatBaseQuantities(aMaterial As CalculationsData, aCalcRescaled As Boolean)
           CalculateMaterialRolledUpQuantities(aMaterial, True)

           CalculateRelativeQuantities(aMaterial, True)

           If aCalcRescaled Then
               aMaterial.RescaledQuantity = 100
               CalculateReScaledQuantities(aMaterial)
           End If
       End Sub

       Private Sub RescaleQuantityDown(aMaterial As CalculationsData)
           If aMaterial.Parent IsNot Nothing Then
               ' For example, parent rescaled 80 and relative 25 give 80 * 25 / 100 = 20. The root
               ' keeps its own value because it has no parent.
               aMaterial.RescaledQuantity = aMaterial.Parent.RescaledQuantity*aMaterial.RelativeQuantity/100
           End If

           For Each lChild In aMaterial.Children
               RescaleQuantityDown(lChild)
           Next
       End Sub

	''' <summary>
	''' Only the first material is shifted by aValue. Every ancestor is set to the sum of its
	''' children's rescaled values, so totals stay consistent up to the root.
	''' </summary>
	Private Sub AlignParentRescaledQuantities(aMat As CalculationsData, aValue As Double, Optional aFirstMat As Boolean = True)
		If aFirstMat Then
			aMat.RescaledQuantity -= aValue
           Else
               aMat.RescaledQuantity = CalculateRolledupRescaled(aMat)
		End If

		If aMat.Parent IsNot Nothing Then
			AlignParentRescaledQuantities(aMat.Parent, aValue, False)
		End If
	End Sub

	Private Sub RescaleQuantitiesOnMove(aMat As CalculationsData)
		For Each lChild In aMat.Children
			RescaleQuantitiesOnMove(lChild)
		Next

		If aMat.Children.Count > 0 Then
			aMat.RescaledQuantity = CalculateRolledupRescaled(aMat)
		End If
	End Sub


       ''' <summary>
       ''' Children are handled first. For a child with rescaled 20 under a parent at 80, relative
       ''' becomes 25. If the parent's rolled-up quantity is 200, the child's quantity becomes 50.
       ''' </summary>
       Private Sub RecalculateQuantitiesBasedOnRescaledQty(aMaterial As CalculationsData)
           For Each lChild In aMaterial.Children
               RecalculateQuantitiesBasedOnRescaledQty(lChild)
           Next

           If aMaterial.Parent IsNot Nothing Then
               ' If either rescaled value is zero, the step is skipped to avoid dividing by zero,
               ' and the old relative quantity and quantity are left unchanged.
               If aMaterial.Parent.RescaledQuantity <> 0 AndAlso aMaterial.RescaledQuantity <> 0 Then
                   aMaterial.RelativeQuantity = aMaterial.RescaledQuantity/aMaterial.Parent.RescaledQuantity*100

                   ' A parent with no rolled-up quantity takes its rescaled value as one, so
                   ' children still get a quantity.
                   If aMaterial.Parent.RolledupQuantity = 0 Then
                       aMaterial.Parent.RolledupQuantity = aMaterial.Parent.RescaledQuantity
                   End If
                   aMaterial.Quantity = aMaterial.Parent.RolledupQuantity*aMaterial.RelativeQuantity/100
               End If
           Else
               aMaterial.RelativeQuantity = 100
           End If
       End Sub

       ''' <summary>
       ''' Returns 0 for a node without children.
       ''' </summary>
       Private Function CalculateRolledupRescaled(aMaterial As CalculationsData) As Double
           Dim lReturn = 0.0

           For Each lChild In aMaterial.Children
               lReturn += lChild.RescaledQuantity
           Next

           Return lReturn
       End Function

       ''' <summary>
       ''' True only when the children's relative quantities add up to exactly 100 at every level
       ''' that has children. A node with no children sums to 0 and returns False. The comparison is
       ''' exact, so a sum that misses 100 by rounding counts as not 100.
       ''' </summary>
       Private Function IsRolledupRelative100(aMaterial As CalculationsData) As Boolean
           Dim lRolledupRelative = 0.0
           For Each lChild In aMaterial.Children
               lRolledupRelative += lChild.RelativeQuantity
           Next

           If lRolledupRelative <> 100 Then
               Return False
           End If

           For Each lChild In aMaterial.Children
               If lChild.Children.Count > 0 AndAlso Not IsRolledupRelative100(lChild) Then
                   Return False
               End If
           Next

           Return True
       End Function
   End Class

Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.FormulaWorkbench.EF
Imports Xunit

Public Class Part009Tests

    ''' <summary>
    ''' RolledupQuantity starts equal to Quantity.
    ''' </summary>
    Private Shared Function Cell(aId As Decimal, aParent As Decimal, aQuantity As Double, aRescaled As Double, aRelative As Double) As FormulationBuilderQuantitiesAndIdentifiers
        Return New FormulationBuilderQuantitiesAndIdentifiers With {.MaterialUniqueId = aId, .ParentUniqueId = aParent, .Quantity = aQuantity,
                                                                    .RescaledQuantity = aRescaled, .RelativeQuantity = aRelative, .RolledupQuantity = aQuantity}
    End Function

    ''' <summary>
    ''' The formula workbench's trigger: a group's new rescaled value is passed down to its children by their
    ''' share of the group's rolled-up quantity, and the formulation's rescaled total follows.
    ''' </summary>
    <Fact>
    Public Sub TriggerRescalesTheGroupsChildrenByTheirShareOfItsRolledUpQuantity()
        ' Arguments are id, parent, quantity, rescaled and relative. The tree is root 1 with
        ' children 2 and 3, and group 2 with children 4 and 5.
        Dim lRoot = Cell(1, 0, 100, 100, 100)
        Dim lGroup = Cell(2, 1, 50, 40, 40)
        Dim lOther = Cell(3, 1, 60, 60, 60)
        Dim lFirst = Cell(4, 2, 10, 0, 0)
        Dim lSecond = Cell(5, 2, 30, 0, 0)
        ' Constructed with Nothing; these quantity calculations run without a session.
        Dim lCalculations As New FormulationBuilderQuantityCalculations(Nothing)

        ' Triggers material 2 with the new value 80.
        lCalculations.OnMaterialTriggerCalculations(New FormulationBuilderTriggerCalculationsParameters With {
            .Cells = New List(Of FormulationBuilderQuantitiesAndIdentifiers) From {lRoot, lGroup, lOther, lFirst, lSecond},
            .MaterialUniqueId = 2, .NewValue = 80})

        ' The group's rolled-up quantity becomes 10 + 30 = 40, the sum of its children's
        ' quantities, replacing its own 50.
        Assert.Equal(40, lGroup.RolledupQuantity.Value, 6)
        ' Each child's share of 40: 10 / 40 = 25 and 30 / 40 = 75, in percent.
        Assert.Equal(25, lFirst.RelativeQuantity.Value, 6)
        Assert.Equal(75, lSecond.RelativeQuantity.Value, 6)
        ' Each rescaled value is the new value times its share: 80 × 0.25 = 20 and 80 × 0.75 = 60.
        Assert.Equal(20, lFirst.RescaledQuantity.Value, 6)
        Assert.Equal(60, lSecond.RescaledQuantity.Value, 6)
        ' 140 is the group's new 80 plus material 3's unchanged 60.
        Assert.Equal(140, lRoot.RescaledQuantity.Value, 6)
    End Sub

    ''' <summary>
    ''' Removing a material in the builder recalculates every formulation: one that is left with only its
    ''' root is reset, and the formulations after it are still recalculated and returned.
    ''' </summary>
    <Fact>
    Public Sub RemovingAMaterialRecalculatesTheFormulationsAfterOneLeftWithOnlyItsRoot()
        ' Two formulations, rooted at 10 and 20, each with a rescaled total of 50.
        Dim lFirst As New FormulationBuilderColumnDTO With {.MaterialUniqueId = 10, .RescaledQuantity = 50, .RelativeQuantity = 100}
        Dim lSecond As New FormulationBuilderColumnDTO With {.MaterialUniqueId = 20, .RescaledQuantity = 50, .RelativeQuantity = 100}
        Dim lKept As New FormulationBuilderRowDTO
        ' The kept row has nothing under root 10 and 30 under root 20.
        lKept.Cells.Add(New FormulationBuilderRowCellDTO With {.MaterialUniqueId = 11, .ParentUniqueId = 10})
        lKept.Cells.Add(New FormulationBuilderRowCellDTO With {.MaterialUniqueId = 21, .ParentUniqueId = 20, .Quantity = 30, .RescaledQuantity = 30, .RelativeQuantity = 60})
        Dim lRemoved As New FormulationBuilderRowDTO
        ' The removed row holds 50 under root 10 and 20 under root 20, the same numbers as the
        ' list passed below.
        lRemoved.Cells.Add(New FormulationBuilderRowCellDTO With {.MaterialUniqueId = 12, .ParentUniqueId = 10, .Quantity = 50, .RescaledQuantity = 50, .RelativeQuantity = 100})
        lRemoved.Cells.Add(New FormulationBuilderRowCellDTO With {.MaterialUniqueId = 22, .ParentUniqueId = 20, .Quantity = 20, .RescaledQuantity = 20, .RelativeQuantity = 40})

        ' Argument order: remaining rows, formulation columns, the list {50, 20}, then the removed
        ' row.
        Dim lResult = New FormulationBuilderQuantityCalculations(Nothing).OnMaterialRemove(New List(Of FormulationBuilderRowDTO) From {lKept},
            New List(Of FormulationBuilderColumnDTO) From {lFirst, lSecond}, New List(Of Double) From {50, 20}, lRemoved)

        ' One result per formulation, indexed 0 and 1. Formulation 0 is still returned although
        ' only its root remains.
        Assert.Equal({0D, 1D}, lResult.Results.Select(Function(x) x.Item1))
        ' Formulation 10 has no quantity left, so it resets to 0. Formulation 20 keeps the kept
        ' row's 30, which is now 30 of 30, or 100 percent.
        Assert.Equal(0, lFirst.RescaledQuantity.Value, 6)
        Assert.Equal(30, lSecond.RescaledQuantity.Value, 6)
        Assert.Equal(100, lKept.Cells(1).RelativeQuantity.Value, 6)
    End Sub

    ''' <summary>
    ''' A material on the skip list is left out of every result walk with its subtree, also when it lies
    ''' below the material the walk starts from.
    ''' </summary>
    <Fact>
    Public Sub CalculationResultsLeaveOutASkippedDescendant()
        ' The chain is 1 → 2 → 3, and each material gets one parameter, calculated parameter and
        ' price. Without the skip list, all four result lists would name all three.
        Dim lGrandchild As New FormulationMaterialDTO With {.MaterialUniqueID = 3}
        Dim lChild As New FormulationMaterialDTO With {.MaterialUniqueID = 2, .Children = New List(Of FormulationMaterialDTO) From {lGrandchild}}
        Dim lRoot As New FormulationMaterialDTO With {.MaterialUniqueID = 1, .Children = New List(Of FormulationMaterialDTO) From {lChild}}
        For Each lMaterial In {lRoot, lChild, lGrandchild}
            lMaterial.Parameters.Add(New FormulationParameterDTO)
            lMaterial.CalculatedParameters.Add(New FormulationCalculatedParameterDTO)
            lMaterial.Prices.Add(New FormulationPriceDTO)
        Next

        ' Material 3 is on the skip list. The middle argument is Nothing.
        Dim lResults = New FwbCalculationsHelper().GetAllResults(lRoot, Nothing, New List(Of Decimal) From {3})

        ' Results follow the walk from the root, 1 then 2. Material 3 is absent from every list.
        Assert.Equal({1D, 2D}, lResults.MaterialsResults.Select(Function(x) x.MaterialUniqueID))
        Assert.Equal({1D, 2D}, lResults.ParametersResults.Select(Function(x) x.MaterialUniqueID))
        Assert.Equal({1D, 2D}, lResults.CalculatedParametersResults.Select(Function(x) x.MaterialUniqueID))
        Assert.Equal({1D, 2D}, lResults.PricesResults.Select(Function(x) x.MaterialUniqueID))
    End Sub

    ''' <summary>
    ''' Removing a material from the workbench also takes it off the request's favorites.
    ''' </summary>
    <Fact>
    Public Sub RemovingAMaterialTakesItOffTheFavorites()
        Dim lSession As New Moq.Mock(Of RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        ' The session's Cache returns a real ThreadSafeCache. Other session members keep Moq's
        ' defaults.
        lSession.SetupGet(Function(x) x.Cache).Returns(New RnD.BusinessLayer.EF.Common.ThreadSafeCache())
        Dim lChild As New FormulationMaterialDTO With {.MaterialUniqueID = 2}
        Dim lRoot As New FormulationMaterialDTO With {.MaterialUniqueID = 1, .Children = New List(Of FormulationMaterialDTO) From {lChild}}
        ' Favorites name materials 2 and 3, but only material 2 is in the formulation tree.
        Dim lRequest As New RnD.BusinessLayer.Interfaces.Model.RequestFullDTO With {.FormulaWorkbench = New FormulaWorkbenchDTO With {
            .FormulationMaterial = lRoot,
            .FormulationFavorites = New List(Of FormulationFavoriteDTO) From {New FormulationFavoriteDTO With {.MaterialID = 2}, New FormulationFavoriteDTO With {.MaterialID = 3}}}}

        ' Removes child 2 from root 1.
        Call New RnD.FormulaWorkbench.EF.Formulation.FormulationMaterials(lSession.Object).RemoveMaterial(lRequest, lRoot, lChild)

        ' Only the favorite for the removed material goes; the favorite for material 3 stays.
        Assert.Equal({3D}, lRequest.FormulaWorkbench.FormulationFavorites.Select(Function(x) x.MaterialID))
    End Sub

End Class

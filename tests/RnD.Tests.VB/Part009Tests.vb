Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.FormulaWorkbench.EF
Imports Xunit

Public Class Part009Tests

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
        Dim lRoot = Cell(1, 0, 100, 100, 100)
        Dim lGroup = Cell(2, 1, 50, 40, 40)
        Dim lOther = Cell(3, 1, 60, 60, 60)
        Dim lFirst = Cell(4, 2, 10, 0, 0)
        Dim lSecond = Cell(5, 2, 30, 0, 0)
        Dim lCalculations As New FormulationBuilderQuantityCalculations(Nothing)

        lCalculations.OnMaterialTriggerCalculations(New FormulationBuilderTriggerCalculationsParameters With {
            .Cells = New List(Of FormulationBuilderQuantitiesAndIdentifiers) From {lRoot, lGroup, lOther, lFirst, lSecond},
            .MaterialUniqueId = 2, .NewValue = 80})

        Assert.Equal(40, lGroup.RolledupQuantity.Value, 6)
        Assert.Equal(25, lFirst.RelativeQuantity.Value, 6)
        Assert.Equal(75, lSecond.RelativeQuantity.Value, 6)
        Assert.Equal(20, lFirst.RescaledQuantity.Value, 6)
        Assert.Equal(60, lSecond.RescaledQuantity.Value, 6)
        Assert.Equal(140, lRoot.RescaledQuantity.Value, 6)
    End Sub

End Class

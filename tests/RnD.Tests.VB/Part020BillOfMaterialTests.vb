Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports Xunit

Public Class Part020BillOfMaterialTests

    ''' <summary>
    ''' A bill-of-material item whose conversion factor alone changed is written and reported as changed; mapped
    ''' again with nothing changed, it is not.
    ''' </summary>
    <Fact>
    Public Sub MapWithoutIds_WritesAChangedConversionFactorAndSkipsAnUnchangedItem()
        Dim lAssembler As New BillOfMaterialAssembler()
        Dim lItem As New BillOfMaterialItemFullDTO With {.Quantity = 2D, .Unit = "kg", .ConversionFactor = 1.5D}
        Dim lStored As New RndvBomItem With {.QUANTITY = 2D, .UOM = "kg", .CONV_FACTOR = 1D, .CALC_FLAG = "N",
                                             .RELEVENCY_TO_COSTING = "0", .BULK_MATERIAL = "0", .FIXED_QTY = "0"}

        Assert.True(lAssembler.MapWithoutIds(lItem, lStored))
        Assert.Equal(1.5D, lStored.CONV_FACTOR)
        Assert.False(lAssembler.MapWithoutIds(lItem, lStored))
    End Sub

End Class

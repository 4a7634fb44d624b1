' Calculates explosion quantities for regulatory use. The inherited preorder calculation runs
' first. Then the tree is rescaled top-down so that at each level the children's contributions,
' measured in the parent's unit, add up to the parent's quantity.
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace CalculationStrategy

Public Class RegulatoryBomExplosionQuantityCalculationStrategy : Inherits BasePreorderQuantityCalculationStrategy

    Public Sub New(aSession As Interfaces.ISession(Of RnDConnection), Optional aQuantityFormat As String = "F.3")
        MyBase.New(aSession, aQuantityFormat)
    End Sub

    Public Overrides Sub CalculateQuantities(aRootExplosionItem As BillOfMaterialExplosionItemDTO,
                                             aBaseQuantity As QuantityDTO)
        MyBase.CalculateQuantities(aRootExplosionItem, aBaseQuantity)
        ActualizeItemQuantities(aRootExplosionItem, aBaseQuantity)
    End Sub

    Private Sub ActualizeItemQuantities(aParentItem As BillOfMaterialExplosionItemDTO, aParentQuantity As QuantityDTO)
        Dim lBaseContrib As Decimal = 0
        For Each item In aParentItem.Items
            lBaseContrib += GetContributionQuantity(item, aParentQuantity.Unit)
        Next
        For Each item In aParentItem.Items
            ' Example: a parent value of 10 with child contributions of 3 and 2 gives a sum of 5
            ' and a proportion of 2, so each child quantity doubles. A zero sum makes the division
            ' throw.
            Dim lProportion As Decimal? = aParentQuantity.Value / lBaseContrib
            item.Quantity *= lProportion
            Dim lQuantityDto As New QuantityDTO
            ' The contribution is recomputed after scaling and becomes the target that this
            ' child's own children are scaled to.
            lQuantityDto.Value = GetContributionQuantity(item, aParentQuantity.Unit)
            lQuantityDto.Unit = aParentQuantity.Unit
            ActualizeItemQuantities(item, lQuantityDto)
        Next
    End Sub


End Class

End Namespace

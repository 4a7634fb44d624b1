''' <summary>
''' Converts a bill-of-material explosion item DTO into a BomExplosionItem, copying its whole
''' subtree. Map returns Nothing for a Nothing source. Otherwise the identifying, quantity and unit
''' fields go by position into the BomExplosionItem constructor, so their order must match its
''' parameter list. CalculationFlag becomes True only when it equals NullableBool.True, so False and
''' any other value give False. Display and error fields are set afterwards, and Items is always a
''' new list. Each source child is mapped recursively, so a three-level DTO tree yields a
''' three-level item tree. aSource.Items must not be Nothing, since For Each over it would throw.
''' </summary>
Friend Class Mappers

    Friend Shared Function Map(aSource As BusinessLayer.Interfaces.Model.BillOfMaterialExplosionItemDTO) As Model.Belmebex.BomExplosionItem
        If aSource Is Nothing Then
            Return Nothing
        End If
        Dim Destination As New Model.Belmebex.BomExplosionItem(
            aSource.SP,
            aSource.MaterialValue,
            aSource.SP_Version,
            aSource.Alternative,
            aSource.BomUsage,
            aSource.ComponentSp,
            aSource.ComponentMaterialValue,
            aSource.ComponentSpVersion,
            aSource.ComponentLocation,
            aSource.ComponentLocationShortDescription,
            aSource.ComponentUniqueId,
            aSource.EnableUnitEditing,
            aSource.AssemblyScrap,
            aSource.ComponentScrap,
            aSource.LeadTimeOffset,
            aSource.ItemCategory,
            aSource.IssueLocation,
            aSource.BomItemType,
            aSource.OperationalStep,
            aSource.Code,
            aSource.AlternativeGroup,
            aSource.AlternativePriority,
            aSource.RelevencyToCosting,
            aSource.BulkMaterial,
            aSource.FixedQuantity,
            aSource.MakeUp,
            aSource.ItemNumber,
            aSource.Quantity,
            aSource.MinimumQuantity,
            aSource.MaximumQuantity,
            aSource.Unit,
            aSource.ConversionFactor,
            aSource.ToUnit,
            aSource.CalculationFlag = Common.Enums.NullableBool.True,
            aSource.Yield)
        Destination.StringQuantity = aSource.StringQuantity
        Destination.QuantityFormat = aSource.QuantityFormat
        Destination.ExplosionError = aSource.ExplosionError
        Destination.BomLevel = aSource.BomLevel
        Destination.ImageLink = aSource.ImageLink
        Destination.Items = New List(Of Model.Belmebex.BomExplosionItem)

        For Each Item In aSource.Items
            Destination.Items.Add(Map(Item))
        Next
        Return Destination
    End Function

End Class

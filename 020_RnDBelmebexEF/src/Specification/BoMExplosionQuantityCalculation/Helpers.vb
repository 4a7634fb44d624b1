' Holds small data types used while exploding a bill of materials and rolling up component lists.
' One type links an explosion item with its child items, an intermediate component tree and a
' contribution. A shared base gives each list entry its own GUID, item quantity, contribution and
' explosion item. Its two subclasses carry either an intermediate tree or the source component
' list.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Belmebex.EF.ComponentList

Namespace Specification.BoMExplosionQuantityCalculation
Class BomItemWithRolledupComponents
    Public Property BomItem As BillOfMaterialExplosionItemDTO
    Public Property ChildItems As List(Of BomItemWithRolledupComponents)
    Public Property Intermediate As ComponentTreeNode
    Public Property Contribution As Decimal

    Public Sub New(aItem As BillOfMaterialExplosionItemDTO)
        BomItem = aItem
        ChildItems = New List(Of BomItemWithRolledupComponents)
        ' Contribution starts at 100 until a caller sets a real share.
        Contribution = 100
    End Sub

End Class

Class IntermediateList
    Inherits ComponentItemsBase

    Public Property IntermediateTree As ComponentTreeNode
End Class

Class ComponentsList
    Inherits ComponentItemsBase

    Public Property SourceComponentList As ComponentListFullDTO

End Class

MustInherit Class ComponentItemsBase
    Public GUID As String
    Public Property ItemQuantity As Decimal?
    Public Property ItemContribution As Decimal?

    Public Property BomExplosionItem As BillOfMaterialExplosionItemDTO

    ''' <summary>
    ''' True only when an explosion item is attached and its GroupBy is set. It is false when there
    ''' is no item.
    ''' </summary>
    Public ReadOnly Property UsedAsGroup As Boolean
        Get
           Return BomExplosionItem IsNot Nothing AndAlso BomExplosionItem.GroupBy IsNot Nothing
        End Get
    End Property
    Public Sub New()
        ' Each instance gets a new GUID, so two entries for the same explosion item are still told
        ' apart.
        GUID = System.Guid.NewGuid.ToString
    End Sub
End Class

End Namespace

' Change-tracked BOM exposing header, items and grid layout read-only; items change only through
' AddBomItem and RemoveBomItem, the latter keyed by item number.
Imports RnD.Common
Imports RnD.Model.BaseTypes

Namespace Model.Belmebex

  Public Interface ISpecificationBillOfMaterial
    Inherits IHasChangeTracking

    ReadOnly Property GridLayout As IReadOnlyCollection(Of ILayout)

    ReadOnly Property BomHeader As ISpecificationBomHeader
    ReadOnly Property BomItems As IReadOnlyCollection(Of ISpecificationBomItem)

    Sub AddBomItem(aBomItemToAdd As ISpecificationBomItem)
    Sub RemoveBomItem(aItemNumber As Decimal)

  End Interface

End Namespace

' Groups a BOM header, its item list and one info field.
Namespace Model.Belmebex

  Public Interface IBillOfMaterial

    Property BomHeader As BomHeader
    Property BomItems As List(Of BomItem)
    Property BomInfoField As BomInfoField

  End Interface

End Namespace

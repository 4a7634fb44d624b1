' Settable inputs for a BOM explosion; every numeric key is nullable, so unset means Nothing, not
' zero.
Namespace Model.Belmebex

  Public Interface IBillOfMaterialExplosionParameter
    Property SP As Decimal?
    Property SpVersion As Decimal?
    Property Alternative As Decimal?
    Property Location As Decimal?
    Property BomUsage As Decimal?
    Property BaseQuantity As Decimal?
    Property Unit As String
  End Interface

End Namespace

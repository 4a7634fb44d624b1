' Explosion result holding the merged components, their level and a validity flag.
Imports RnD.Common

Namespace Model.Belmebex

  Public Interface IComponentDeclaration

    Property ExplosionIsValid As Boolean

    Property MergedComponents As List(Of Component)

    Property ComponentLevel As ComponentLevel

  End Interface

End Namespace

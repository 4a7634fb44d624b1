' Plain settable data holder that pairs an explosion validity flag with a merged component list
' and a component level, with no logic.
Namespace Model.Belmebex
Public Class ComponentDeclaration
    Implements IComponentDeclaration

    Public Property ExplosionIsValid() As Boolean Implements IComponentDeclaration.ExplosionIsValid
    Public Property MergedComponents() As List(Of Component) Implements IComponentDeclaration.MergedComponents
    Public Property ComponentLevel As Common.Enums.ComponentLevel Implements IComponentDeclaration.ComponentLevel
End Class
End Namespace

' Record that ties a GUID and an optional quantity to a component list, a BomExplosionItem and a
' group component.
Imports RnD.Model
Imports Newtonsoft.Json
Imports RnD.Model.Belmebex

Namespace Model.Belmebex
Public Class IntermediateRollup
    Implements IIntermediateRollup

    ''' <summary>
    ''' Every argument is stored as given, with no checks for Nothing.
    ''' </summary>
    Sub New(aGUID As String, aQuantity As Decimal?, aComponentList As ISpecificationComponentList, aBomExplosionItem As BomExplosionItem, aGroup As ISpecificationComponent)
        Me.GUID = aGUID
        Me.Quantity = aQuantity
        Me.ComponentList = aComponentList
        Me.BomExplosionItem = aBomExplosionItem
        Group = aGroup
    End Sub
    ''' <summary>
    ''' GUID and Group are fixed by the constructor, while Quantity, ComponentList and
    ''' BomExplosionItem can be replaced afterwards.
    ''' </summary>
    Public ReadOnly Property GUID As String Implements IIntermediateRollup.GUID

    Public ReadOnly Property Group As ISpecificationComponent Implements IIntermediateRollup.Group
    Public Property Quantity As Decimal? Implements IIntermediateRollup.Quantity

    Public Property ComponentList As ISpecificationComponentList Implements IIntermediateRollup.ComponentList

    Public Property BomExplosionItem As BomExplosionItem Implements IIntermediateRollup.BomExplosionItem
End Class
End Namespace

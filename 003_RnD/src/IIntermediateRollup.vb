''' <summary>
''' Intermediate rollup for groups
''' </summary>
Public Interface IIntermediateRollup
    ''' <summary>
    ''' GUID and Group are read-only, while quantity, component list and explosion item can be set.
    ''' </summary>
    ReadOnly Property GUID() As String
    ReadOnly Property Group() As Model.ISpecificationComponent
    Property Quantity() As Nullable(Of Decimal)
    Property ComponentList() As Model.ISpecificationComponentList
    Property BomExplosionItem() As Model.Belmebex.BomExplosionItem
End Interface

' An entity made up only of a five-part decimal composite key, SC, PG, PGNODE, PA and PANODE,
' ordered by EntityKey positions 1 to 5; ToString is delegated to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvScPaPk : Inherits BaseEntity : Implements IEventRules, IEntity

    <EntityKey(1)> Public Property SC() As Decimal
    <EntityKey(2)> Public Property PG() As Decimal
    <EntityKey(3)> Public Property PGNODE() As Decimal
    <EntityKey(4)> Public Property PA() As Decimal
    <EntityKey(5)> Public Property PANODE() As Decimal

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

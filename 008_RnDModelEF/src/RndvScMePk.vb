' An entity made up only of a seven-part decimal composite key, SC through MENODE, ordered by
' EntityKey positions 1 to 7; ToString is delegated to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvScMePk : Inherits BaseEntity : Implements IEventRules, IEntity

    <EntityKey(1)> Public Property SC() As Decimal
    <EntityKey(2)> Public Property PG() As Decimal
    <EntityKey(3)> Public Property PGNODE() As Decimal
    <EntityKey(4)> Public Property PA() As Decimal
    <EntityKey(5)> Public Property PANODE() As Decimal
    <EntityKey(6)> Public Property [ME]() As Decimal
    <EntityKey(7)> Public Property MENODE() As Decimal

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

' Maps a row keyed only by SP, IC, ICNODE and SP_VERSION, in that key order, with no other data or
' navigation properties.
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Partial Public Class RndvSpIcPk
    Inherits BaseEntity

    <EntityKey(1)> Public Property SP() As Decimal
    <EntityKey(2)> Public Property IC() As Decimal
    <EntityKey(3)> Public Property ICNODE() As Decimal
    <EntityKey(4)> Public Property SP_VERSION() As Decimal

    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class

' Maps an attribute link of an SP item node, keyed by SP, SP_VERSION, ICNODE and IINODE. AU and
' AU_VERSION sit outside the key, so each node holds one such row, read through
' IAttributeEntityBase.
Imports System.Data.Entity
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Partial Public Class RndvSpIiPpsgAu
    Inherits BaseEntity
    Implements IAttributeEntityBase

    <EntityKey(1)> Public Property SP() As Decimal
    <EntityKey(2)> Public Property SP_VERSION() As Decimal
    <EntityKey(3)> Public Property ICNODE() As Decimal
    <EntityKey(4)> Public Property IINODE() As Decimal

    Public Property AU() As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION() As Decimal Implements IAttributeEntityBase.AU_VERSION

    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class

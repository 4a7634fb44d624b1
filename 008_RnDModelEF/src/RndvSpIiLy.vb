' Maps the layout assigned to an SP item node. SEQ is part of the key with SP, SP_VERSION, ICNODE
' and IINODE, so one node can hold several layout rows. LY and LY_VERSION are exposed through
' IPPSGLayoutTable.
Imports System.Data.Entity
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Partial Public Class RndvSpIiLy
    Inherits BaseEntity
    Implements IPPSGLayoutTable

    <EntityKey(1)> Public Property SP() As Decimal
    <EntityKey(2)> Public Property SP_VERSION() As Decimal
    <EntityKey(3)> Public Property ICNODE() As Decimal
    <EntityKey(4)> Public Property IINODE() As Decimal
    <EntityKey(5)> Public Property SEQ() As Decimal
    Public Property LY() As Decimal Implements IPPSGLayoutTable.LY
    Public Property LY_VERSION() As Decimal Implements IPPSGLayoutTable.LY_VERSION

    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class

' Maps a row keyed by eight Decimal columns, ordered 1 to 8 by EntityKey attributes and ending in
' CELL. It carries the IExtendedAuditEntity fields: TR_SEQ and EV_SEQ as Decimal, and PROPERTY,
' OLD_VALUE and NEW_VALUE as strings.
Imports RnD.Model.EF.Attributes
Public Class RndvScMeCellHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IExtendedAuditEntity

    <EntityKey(1)>
    Property SC As Decimal

    <EntityKey(2)>
    Property PG As Decimal

    <EntityKey(3)>
    Property PGNODE As Decimal

    <EntityKey(4)>
    Property PA As Decimal

    <EntityKey(5)>
    Property PANODE As Decimal

    <EntityKey(6)>
    Property [ME] As Decimal

    <EntityKey(7)>
    Property MENODE As Decimal

    <EntityKey(8)>
    Property CELL As Decimal

    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ

    ''' <summary>
    ''' The brackets are needed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.PROPERTY

    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction, so any change in format happens there.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

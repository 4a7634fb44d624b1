' Maps a row keyed by eleven Decimal columns, ordered 1 to 11 by EntityKey attributes, running
' from SC through ID. It carries the same IExtendedAuditEntity fields as the other history
' entities, with ToString delegated to RnDConnection.GetStringFunction.
Imports RnD.Model.EF.Attributes
Public Class RndvScMeCellSpreadSheetCellHsDetails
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

    ''' <summary>
    ''' Key positions 8 to 11 take SS_ID, WS_ID, ROW_ID and ID in that order.
    ''' </summary>
    <EntityKey(8)>
    Property SS_ID As Decimal

    <EntityKey(9)>
    Property WS_ID As Decimal

    <EntityKey(10)>
    Property ROW_ID As Decimal

    <EntityKey(11)>
    Property ID As Decimal


    ''' <summary>
    ''' The audit fields carry no EntityKey attribute, so they stay outside the key.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.TR_SEQ

	Public Property EV_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ

	Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.PROPERTY

	Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE

	Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

    ''' <summary>
    ''' GetStringFunction gets the whole object.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

' Maps a row keyed by nine Decimal columns, numbered 1 to 9 by EntityKey attributes, that also
' carries the IExtendedAuditEntity fields: two Decimal sequence numbers plus a property name with
' its old and new values as strings. ToString hands the whole object to
' RnDConnection.GetStringFunction instead of formatting it locally.
Imports RnD.Model.EF.Attributes
Public Class RndvScMeAuHsDetails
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

    ''' <summary>
    ''' ME is bracketed because Me is a Visual Basic keyword.
    ''' </summary>
    <EntityKey(6)>
    Property [ME] As Decimal

    <EntityKey(7)>
    Property MENODE As Decimal

    <EntityKey(8)>
    Property AU As Decimal

    <EntityKey(9)>
    Property AUSEQ As Decimal


    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ

    ''' <summary>
    ''' PROPERTY is bracketed because Property is a keyword, so the name matches the interface
    ''' member.
    ''' </summary>
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.PROPERTY

    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

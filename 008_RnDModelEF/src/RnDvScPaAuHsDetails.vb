' Holds one property-level change record keyed by SC, PG, PGNODE, PA, PANODE, AU and AUSEQ, in
' EntityKey order 1 to 7. Besides the key, it carries the IExtendedAuditEntity fields: transaction
' and event sequence numbers, plus the property name with its old and new values as strings.
Imports RnD.Common

Public Class RndvScPaAuHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity


    <Attributes.EntityKey(1)>
    Public Overloads Property SC As Decimal
    <Attributes.EntityKey(2)>
    Public Overloads Property PG As Decimal
    <Attributes.EntityKey(3)>
    Public Overloads Property PGNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Overloads Property PA As Decimal
    <Attributes.EntityKey(5)>
    Public Overloads Property PANODE As Decimal
    <Attributes.EntityKey(6)>
    Public Overloads Property AU As Decimal
    <Attributes.EntityKey(7)>
    Public Overloads Property AUSEQ As Decimal
    Public Overloads Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Overloads Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Overloads Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Overloads Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Overloads Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        ' Formatting of the whole entity is handed to RnDConnection.GetStringFunction rather than
        ' done here.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

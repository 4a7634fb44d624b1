' Holds one history row keyed by seven decimal columns, SC through MENODE, in the order set by the
' EntityKey numbers 1 to 7. The other properties carry the standard audit fields that
' IStandardAuditEntity requires: who acted, what happened and why, when it was logged, transaction
' and event sequence numbers, details and an optional language id. ToString passes the whole
' entity to RnDConnection.GetStringFunction.
Imports RnD.Common

Public Class RndvScMeHs
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IStandardAuditEntity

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
    Public Overloads Property [ME] As Decimal
    <Attributes.EntityKey(7)>
    Public Overloads Property MENODE As Decimal
    Public Overloads Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
    Public Overloads Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Overloads Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
    Public Overloads Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    Public Overloads Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
    Public Overloads Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
    Public Overloads Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ
    Public Overloads Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ
    Public Overloads Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so a history row may carry no language id at all.
    ''' </summary>
    Public Overloads Property LANG_ID As Nullable(Of Decimal) Implements Common.History.IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

' Extended audit detail row that RndvCmRt's HistoryDetails attribute names. It repeats that
' entity's three-part key CM, RT, RT_VERSION, so each changed property's name and its old and new
' values can be matched back to one CM–RT link, grouped by transaction and event sequence.
Imports RnD.Common

Public Class RndvCmRtHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity
    <Attributes.EntityKey(1)>
    Public Property CM As Decimal
    <Attributes.EntityKey(2)>
    Public Property RT As Decimal
    <Attributes.EntityKey(3)>
    Public Property RT_VERSION As Decimal
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    Public Overloads Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
End Class

' Extended audit detail row for a CM key that also carries a VERSION value. It records one changed
' property's name with its old and new values, grouped by transaction and event sequence.
Imports RnD.Common

Public Class RndvCmHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity
    <Attributes.EntityKey(1)>
    Public Property CM As Decimal
    ''' <summary>
    ''' VERSION has no EntityKey attribute; CM is the only marked key.
    ''' </summary>
    Public Property VERSION As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Overloads Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
End Class

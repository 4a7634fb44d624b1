' Entity row for one property-level change under a CH key, holding the property name with its old
' and new values and the transaction and event sequence numbers that group it. ToString hands
' formatting to RnDConnection.GetStringFunction.
Imports RnD.Common

Public Class RndvChHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity

    ''' <summary>
    ''' Only CH carries the EntityKey attribute; the sequence and value columns are unmarked.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property CH As Decimal


    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    Public Overloads Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
End Class

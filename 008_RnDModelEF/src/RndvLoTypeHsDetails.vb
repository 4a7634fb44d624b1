' Entity row holding one property-level change for a LO_TYPE. LO_TYPE is its only declared key,
' and each row also carries transaction and event sequence numbers, the property name, and the old
' and new text values.
Imports RnD.Common
Imports RnD.Common.History
Public Class RndvLoTypeHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity
    <Attributes.EntityKey(1)> Public Property LO_TYPE As Decimal

    ''' <summary>
    ''' TR_SEQ and EV_SEQ come from IExtendedAuditEntity and are not part of the EntityKey.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class

' Carries one detail row of an audit entry for a DC and VERSION pair, pairing a property name with
' its old and new values, all held as strings, through IExtendedAuditEntity.
Option Explicit On
Option Infer Off
Option Strict On

Public Class RndvDcHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property DC As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' Brackets escape the reserved word Property so it can be used as a member name.
    ''' </summary>
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

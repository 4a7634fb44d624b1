' Carries one detail row of an audit entry for an EN, recording a property name with its old and
' new values as strings via IExtendedAuditEntity.
Option Explicit On
Option Infer Off
Option Strict On

Public Class RndvEnHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property EN As Decimal
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' Escaped in brackets because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

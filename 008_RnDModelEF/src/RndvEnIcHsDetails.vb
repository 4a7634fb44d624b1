' Carries one detail row of an audit entry for an EN, IC and ICNODE triple, holding a property
' name with its old and new values as strings via IExtendedAuditEntity.
Option Explicit On
Option Infer Off
Option Strict On

Partial Public Class RndvEnIcHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property EN As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    ''' <summary>
    ''' TR_SEQ is declared against IAuditEntity, so IExtendedAuditEntity must inherit that interface
    ''' for this class to compile.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

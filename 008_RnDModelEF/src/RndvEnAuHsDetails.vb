' Carries one detail row of an audit entry for an EN, AU and AUSEQ combination, holding a property
' name with its old and new values as strings through IExtendedAuditEntity.
Option Explicit On
Option Infer Off
Option Strict On

Public Class RndvEnAuHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property EN As Decimal
    ''' <summary>
    ''' Only EN carries an EntityKey tag; AU, AUSEQ and both sequence numbers are untagged.
    ''' </summary>
    Public Property AU As Decimal
    Public Property AUSEQ As Decimal
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

' Holds per-property old and new values, as strings, for audit entries on the item keyed by RQ,
' MAT and UNIQUE_ID, through IExtendedAuditEntity. It complements RndvFmCompHs, sharing its key
' and its TR_SEQ and EV_SEQ values.
Imports RnD.Common
Imports RnD.Common.History

Public Class RndvFmCompHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property RQ As Decimal
    <Attributes.EntityKey(2)>
    Public Property MAT As Decimal
    <Attributes.EntityKey(3)>
    Public Property UNIQUE_ID As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' Bracketed because PROPERTY is a reserved word in Visual Basic.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class

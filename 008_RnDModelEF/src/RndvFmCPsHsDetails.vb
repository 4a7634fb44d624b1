' Detail row for audit history that stores one property name with its old and new value for the
' item keyed by RQ, PR, PR_SEQ and MAT. It is exposed through IExtendedAuditEntity, and its TR_SEQ
' and EV_SEQ hold the same pair as in RndvFmCPsHs.
Imports RnD.Common
Imports RnD.Common.History

Public Class RndvFmCPsHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property RQ As Decimal
    <Attributes.EntityKey(2)>
    Public Property PR As Decimal
    <Attributes.EntityKey(3)>
    Public Property PR_SEQ As Decimal
    <Attributes.EntityKey(4)>
    Public Property MAT As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets escape PROPERTY, a Visual Basic keyword, so it can serve as the member name.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    ''' <summary>
    ''' Values are held as strings, so one column can store a change to a property of any type.
    ''' </summary>
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class

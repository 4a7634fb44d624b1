' Maps one row of extended audit detail, keyed by ST, LO_TYPE and SEQUENCE, with one property's
' old and new text and its sequence numbers. Shared history code reads it through
' IExtendedAuditEntity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvStLoHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property ST As Decimal
    <EntityKey(2)>
    Public Property LO_TYPE As Decimal
    <EntityKey(3)>
    Public Property SEQUENCE As Decimal

    ''' <summary>
    ''' The key above only places the row; these members hold the change.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

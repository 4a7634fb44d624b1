' Maps one row of extended audit detail, keyed by six decimal parts and holding the transaction
' and event sequences plus one property's old and new text. These members come from
' IExtendedAuditEntity, so history code can read the row through that interface.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvStIpAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    ''' <summary>
    ''' The EntityKey arguments, 1 to 6, set each property's position in the composite key.
    ''' </summary>
    <EntityKey(1)>
    Public Property ST As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property IP As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal
    <EntityKey(5)>
    Public Property AU As Decimal
    <EntityKey(6)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    ''' <summary>
    ''' The text form comes from the shared RnDConnection helper.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

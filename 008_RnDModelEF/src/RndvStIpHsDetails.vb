' Maps one row of extended audit detail, keyed by four decimal parts and holding one property's
' old and new text with its transaction and event sequences. Shared history code can reach these
' members through IExtendedAuditEntity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvStIpHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    ''' <summary>
    ''' The EntityKey numbers order the four key parts, with ST first.
    ''' </summary>
    <EntityKey(1)>
    Public Property ST As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property IP As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal


    ''' <summary>
    ''' These five members carry the recorded change itself.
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

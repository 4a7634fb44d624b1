' Holds one audit detail row for a keyed record: which property changed, its old and new values as
' strings, and the TR_SEQ and EV_SEQ numbers that the IExtendedAuditEntity contract exposes. The
' seven decimal properties form a composite key ordered by their EntityKey numbers, and ToString
' hands the whole object to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Partial Public Class RndvIpIePsAuHsDetails
    Inherits BaseEntity
    Implements IEntity,
                IExtendedAuditEntity
    <EntityKey(1)>
    Public Property IP As Decimal
    <EntityKey(2)>
    Public Property IP_VERSION As Decimal
    <EntityKey(3)>
    Public Property IE As Decimal
    <EntityKey(4)>
    Public Property IE_SEQ As Decimal
    <EntityKey(5)>
    Public Property PR_SEQ As Decimal
    <EntityKey(6)>
    Public Property AU As Decimal
    <EntityKey(7)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return [RnDConnection].GetStringFunction(Me)
    End Function
End Class

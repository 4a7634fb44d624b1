' Entity for field-level audit details under a five-part key: PL, IC, ICNODE, AU and AUSEQ. For a
' given TR_SEQ and EV_SEQ it records one changed property with its old and new values as text,
' through IExtendedAuditEntity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPlIcAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Primary Keys"

    <EntityKey(1)>
    Public Property PL As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

    <EntityKey(4)>
    Public Property AU As Decimal

    ''' <summary>
    ''' AUSEQ, as the fifth key part, lets several rows share the same PL, IC, ICNODE and AU.
    ''' </summary>
    <EntityKey(5)>
    Public Property AUSEQ As Decimal

#End Region ' Primary Keys

#Region "Extended Auditing Properties"

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#End Region ' Extended Auditing Properties

#Region " Overrides "

    Public Overrides Function ToString() As String
        Return RnD.Model.EF.RnDConnection.GetStringFunction(Me)
    End Function

#End Region ' Overrides

End Class

' Change-detail row identified by RT, VERSION, AU and AUSEQ. It records one property's old and new
' values, with TR_SEQ and EV_SEQ, through IExtendedAuditEntity, and its ToString uses
' RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvRtAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity


    <EntityKey(1)>
    Public Property RT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property AU As Decimal

    ''' <summary>
    ''' AUSEQ is the fourth key part, so several rows can share the same RT, VERSION and AU.
    ''' </summary>
    <EntityKey(4)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

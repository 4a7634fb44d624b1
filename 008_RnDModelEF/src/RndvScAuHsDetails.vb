' One audit-detail row per changed property: PROPERTY names the field, and OLD_VALUE and NEW_VALUE
' hold its before and after text. TR_SEQ and EV_SEQ carry the sequence numbers required by
' IExtendedAuditEntity. ToString is handed to RnDConnection.GetStringFunction.
Partial Public Class RndvScAuHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' SC, AU and AUSEQ are tagged as key parts 1, 2 and 3. AUSEQ lets several rows share the same
    ''' SC and AU pair.
    ''' </summary>
    <Model.EF.Attributes.EntityKey(1)>
    Public Property SC As Decimal
    <Model.EF.Attributes.EntityKey(2)>
    Public Property AU As Decimal
    <Model.EF.Attributes.EntityKey(3)>
    Public Property AUSEQ As Decimal
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
End Class

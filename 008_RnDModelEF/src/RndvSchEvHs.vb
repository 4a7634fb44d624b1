' Standard history header for an EV record. It records who acted (WHO and WHO_DESCRIPTION), what
' happened (WHAT and WHAT_DESCRIPTION), when (LOGDATE) and why (WHY). TR_SEQ and EV_SEQ group
' entries, and DETAILS carries free text. Per-property before and after values are kept in
' RndvSchEvHsDetails, not here.
Partial Public Class RndvSchEvHs
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IStandardAuditEntity

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    <Model.EF.Attributes.EntityKey(1)>
    Public Property EV As Decimal
    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the UTC offset together with the timestamp, so entries logged from
    ''' different zones stay comparable.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so a history row may exist without any language set.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements Common.History.IStandardAuditEntity.LANG_ID

End Class

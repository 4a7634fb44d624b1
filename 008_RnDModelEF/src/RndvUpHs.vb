' Holds one history row for an UP and VERSION pair. The row records who made a change, what was
' changed and why, and when it was logged. It also carries the TR_SEQ and EV_SEQ values found on
' the auditable entities that name this class in their HistoryTable attribute.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvUpHs
    Inherits BaseEntity
    Implements IEntity
    Implements IStandardAuditEntity

    <EntityKey(1)> _
    Public Property UP() As Decimal
    <EntityKey(2)> _
    Public Property VERSION() As Decimal
    Public Property WHO() As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION() As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT() As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION() As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE() As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY() As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ() As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS() As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so a history row may carry no language.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return Me.GetStringFunction
    End Function
End Class

' Standard audit row for a CM key. It records who acted and a description of them, what was done
' and its description, when it happened, why, free-text details and an optional language id.
' TR_SEQ and EV_SEQ tie the row to a transaction and an event. RndvCmRt names this type as its
' history table through its HistoryTable attribute.
Imports RnD.Common

Public Class RndvCmHs
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IStandardAuditEntity
    <Attributes.EntityKey(1)>
    Public Property CM As Decimal
    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset of the logged moment along with the time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' LANG_ID is the only nullable column here, so a row may carry no language.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements Common.History.IStandardAuditEntity.LANG_ID
    Public Overloads Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

' Maps one audit history row for the entity keyed by AU and VERSION, recording who acted, what
' happened, when (LOGDATE, with offset), why, the transaction and event sequence numbers,
' free-text details and an optional language. RndvAuSql names this class in its HistoryTable
' attribute, so its history is written to rows of this shape.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvAuHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    <EntityKey(1)>
    Public Property AU() As Decimal

    <EntityKey(2)>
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
    Public Property LANG_ID() As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

    ''' <summary>
    ''' The text form is built by GetStringFunction from this instance, the same way as in every
    ''' entity class here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class

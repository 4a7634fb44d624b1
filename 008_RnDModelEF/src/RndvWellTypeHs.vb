' Holds one history row for a well type, recording who made the change, when, what and why, plus
' the transaction and event sequence numbers; the per-property old and new values are kept in
' RndvWellTypeHsDetails.
Imports RnD.Model.EF.Attributes


''' <summary>
''' Represents the entity-type RndvWellTypeHs which maps to the view/table-type RND.RNDV_WELL_TYPE_HS
''' </summary>
Public Class RndvWellTypeHs
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IStandardAuditEntity
#Region "Columns"

    ''' <summary>
    ''' WELL_TP is the only key part here, the same column that keys RndvWellType.
    ''' </summary>
    <EntityKey(1)>
    Public Property WELL_TP As Decimal

    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO

    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' LOGDATE keeps the offset from UTC along with the time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY

    ''' <summary>
    ''' TR_SEQ and EV_SEQ also appear on RndvWellTypeHsDetails alongside WELL_TP.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS

    Public Property LANG_ID As Nullable(Of Decimal) Implements Common.History.IStandardAuditEntity.LANG_ID

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

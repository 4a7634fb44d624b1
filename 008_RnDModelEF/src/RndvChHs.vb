' A standard audit row for the entity keyed by CH, with one key column. It records who acted, what
' was done, why, when it was logged, the transaction and event sequence numbers, the details and
' an optional language. Its members match those of the other standard audit entities.
Imports RnD.Common
Imports RnD.Common.History
Partial Public Class RndvChHs
    Inherits BaseEntity
    Implements IEntity
    Implements IStandardAuditEntity

    ''' <summary>
    ''' CH is the only key, unlike the eight-part key of RndvBomItemHs.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property CH As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' LANG_ID may be Nothing. Every other numeric member defaults to 0.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
'-- eof

' Holds one history record for a spreadsheet keyed by SS. It carries the standard audit fields
' that IStandardAuditEntity requires: who, what, when, why, transaction and event sequence,
' details and language.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvSsHs : Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity


    <EntityKey(1)>
    Public Property SS As [Decimal]

    Public Property WHO As [Decimal] Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the log time together with its UTC offset.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    ''' <summary>
    ''' Unlike the NotMapped TR_SEQ and EV_SEQ on RndvSpSsApproval, these carry no NotMapped
    ''' attribute and are stored with the record.
    ''' </summary>
    Public Property TR_SEQ As [Decimal] Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As [Decimal] Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

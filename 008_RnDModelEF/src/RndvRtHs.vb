' History record type named by RndvRtAc in its HistoryTable attribute. It uses the same RT and
' VERSION key parts and stores who, what, when, why and details through IStandardAuditEntity,
' along with TR_SEQ and EV_SEQ.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History

Public Class RndvRtHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity
    <EntityKey(1)>
    Public Property RT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' Stored as a DateTimeOffset, so the logged time keeps its offset.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS

    ''' <summary>
    ''' Nullable, so a history row may carry no language.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    ''' <summary>
    ''' Formatting is handed to RnDConnection.GetStringFunction, as in the other entities.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

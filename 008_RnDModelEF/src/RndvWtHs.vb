' Holds one simple history record of the type that RndvWtAc names through its HistoryTable
' attribute. It records who acted, as a number with a readable description, and what was done with
' its description. It also records when, why, free-text details, an optional language, and the
' TR_SEQ and EV_SEQ sequence numbers. It is keyed by WT and then VERSION, the same key pair as
' RndvWtAc.
Imports RnD.Common
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History

''' <summary>
''' Standard History table for 
''' This table contains all the defined properties that are needed for the simple history (no detailed history)
''' </summary>
Public Class RndvWtHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

#Region " Constructors "
#End Region

#Region " Properties "
    <EntityKey(1)>
    Public Property WT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property WHO As Decimal Implements RnD.Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements RnD.Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' A DateTimeOffset keeps the offset of the logged time together with the time itself.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements RnD.Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements RnD.Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements RnD.Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so a record may have no language set.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements RnD.Common.History.IStandardAuditEntity.LANG_ID

#End Region

#Region " Tables Properties "

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

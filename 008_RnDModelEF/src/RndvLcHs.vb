' Holds one history header row for an LC and VERSION: who made the change, what was changed, when
' and why, each with a description where one exists. It also carries sequence numbers, free-text
' details and an optional language id. RndvLcLcType names this type as its history table.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvLcHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    <EntityKey(1)>
    Public Property LC As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' A DateTimeOffset keeps the offset from UTC, so log times taken in different time zones stay
    ''' comparable.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY

    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so a history row may carry no language.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#Region " Methods "
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class

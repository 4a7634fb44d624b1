' Defines the history record type that the audited PT entities name in their HistoryTable
' attribute. It is keyed by PT and VERSION only and carries the standard audit fields: who, what,
' when, why, transaction and event sequence numbers, details and an optional language.
#If NET5_0_OR_GREATER = False Then
Imports System.Data.Objects.DataClasses
#End If
Imports RnD.Common.Enums
Imports RnD.Common.History

Public Class RndvPtHs
    Inherits BaseEntity
    Implements Common.IEntity
    Implements IStandardAuditEntity


    <Global.RnD.Model.EF.Attributes.EntityKey(1)>
    Public Property PT As Decimal

    <Global.RnD.Model.EF.Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

#Region "IStandardAuditEntity"

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY

#End Region

#Region "IAuditEntityStandard"

    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
#End Region

    ''' <summary>
    ''' Nullable unlike the other audit numbers, so a history row may be stored with no language id.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

#Region "ToString Override"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class

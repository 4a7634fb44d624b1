' Audit row for login-related events that carries the standard IStandardAuditEntity fields. Its
' key is made of five strings, which are user, browser, SignalR connection, platform and event
' type, rather than a numeric id.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvLoginHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

#Region "Properties"

    ''' <summary>
    ''' EntityKey numbers give the key order, from 1 for USERNAME to 5 for EVENT_TYPE.
    ''' </summary>
    <EntityKey(1)> Public Property USERNAME As String
    <EntityKey(2)> Public Property BROWSER_GUID As String
    <EntityKey(3)> Public Property SIGNALR_ID As String
    <EntityKey(4)> Public Property PLATFORM As String
    <EntityKey(5)> Public Property EVENT_TYPE As String

    ''' <summary>
    ''' WHO is a Decimal, separate from the string USERNAME in the key.
    ''' </summary>
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#End Region


    ''' <summary>
    ''' Like every class here, delegates string formatting to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

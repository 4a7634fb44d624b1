Imports System.Data.Entity.Infrastructure
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.TimeZone

Public Class EventManagerService
    Implements IEventManager

    Private Shared ReadOnly sLogger As ILog = (LogManager.GetLogger(GetType(EventManagerService)))

    Public Sub ProcessEvents(aTransactionId As Decimal, aConnectionName As String, aTimeZoneId As TimeZoneId, Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing, Optional aIsGsmSession As Boolean = False) Implements IEventManager.ProcessEvents
        Try
            ' Each call builds its own SimplisticEventManager, so nothing is shared between
            ' calls.
            Dim eventManager As New SimplisticEventManager()
            eventManager.ProcessEvents(aTransactionId, aConnectionName, aTimeZoneId, aUserName, aBrowserGuid, aIsGsmSession)
        Catch ex As Exception
            ' Errors are only logged, so the caller always gets a normal return whatever
            ' failed.
            sLogger.Error("The event manager has encountered a serious error. All changes will be reverted.", ex)
            ' Do NOT throw an exception here, risk of infinite retries. If the event manager dies, so be it
            ' if it does not die, an user will start a session and trigger all pending events through the local
            ' event manager. Exceptions are trapped in the svc reflection code, so it shouldn't bother the caller.
        End Try
    End Sub
End Class

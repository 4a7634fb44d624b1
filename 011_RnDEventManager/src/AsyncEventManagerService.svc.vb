Imports System.Messaging
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.TimeZone
Imports RnD.Messages.Interfaces
Imports RnD.Messages.Interfaces.Data
Imports RnD.Model.EF

''' <summary>
''' The asynchronous event manager. Each call puts its transaction into the transactional message
''' queue and then consumes the queue: every message is processed by a SimplisticEventManager,
''' with retries, and a message that keeps failing goes to the poison subqueue. As the audit
''' service's client (DerivedFactory registers it) it records the users' sign-ins and sign-outs.
''' </summary>
Public Class AsyncEventManagerService
    Implements IAsyncEventManager, IAuditClientHost

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(AsyncEventManagerService))

    ''' <summary>
    ''' One consumer at a time in this process, so the transactions are processed in queue order.
    ''' </summary>
    Private Shared ReadOnly sConsumerLock As New Object()

    Public Sub ProcessEvents(aTransactionId As Decimal, aConnectionName As String, aTimeZoneId As TimeZoneId, Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing, Optional aIsGsmSession As Boolean = False) Implements IAsyncEventManager.ProcessEvents
        Dim lMessage As New Message(New EventDataMessage With {.TransactionId = aTransactionId,
                                                               .ConnectionName = aConnectionName,
                                                               .TimeZoneId = aTimeZoneId,
                                                               .UserName = aUserName,
                                                               .BrowserGuid = aBrowserGuid,
                                                               .IsGsmSession = aIsGsmSession})
        TransactionalMessageQueueHelper.MessageQueue.Send(lMessage, MessageQueueTransactionType.Single)

        ProcessExistingEvents()
    End Sub

    ''' <summary>
    ''' Processes the messages waiting in the queue until it stays empty for the receive timeout.
    ''' </summary>
    Public Sub ProcessExistingEvents()
        SyncLock sConsumerLock
            Dim lMessage As MessageQueueHelper = GetMessageData(TransactionalMessageQueueHelper.MessageQueue)
            While lMessage IsNot Nothing
                sLogger.InfoFormat("Processing transaction #{0} from the message queue.", lMessage.Data.TransactionId)
                Dim lMonitor As New EventProcessMonitor(lMessage, AddressOf ProcessMessage)
                lMonitor.Process()
                lMessage = GetMessageData(TransactionalMessageQueueHelper.MessageQueue)
            End While
        End SyncLock
    End Sub

    ''' <summary>
    ''' Hands every timed event still to come to the timed event scheduler again, for instance after
    ''' the scheduled tasks were lost. Returns what was done.
    ''' </summary>
    Public Function RescheduleTimedEvents(aSession As ISession(Of RnDConnection)) As String
        Dim lNow As DateTimeOffset = DateTimeOffset.Now
        Dim lEvents As List(Of RndvEvTimed) = aSession.Context.RndvEvTimed.
            Where(Function(x) x.EXECUTE_AT.HasValue AndAlso x.EXECUTE_AT.Value > lNow).
            OrderBy(Function(x) x.EV_SEQ).
            ToList()

        For Each lEvent As RndvEvTimed In lEvents
            aSession.PutTimedEventSchedule(New TimedEventSchedule With {.EventId = lEvent.EV_SEQ,
                                                                        .ExecutionDate = lEvent.EXECUTE_AT.Value,
                                                                        .Description = lEvent.EV_TP,
                                                                        .Operation = TimedEventSchedule.TimedEventSchedulingOperation.CreateOrUpdate})
        Next
        aSession.SaveChanges("EventManager.RescheduleTimedEvents")

        sLogger.InfoFormat("{0} timed events rescheduled.", lEvents.Count)
        Return String.Format("{0} timed events rescheduled.", lEvents.Count)
    End Function

    ''' <summary>
    ''' The audit service's call for each sign-in or sign-out: the login history is written.
    ''' </summary>
    Public Sub LogAuditData(aEventData As AuditEventData) Implements IAuditClientHost.LogAuditData
        LoginDataLogger.LogAuditData(aEventData)
    End Sub

    Private Sub ProcessMessage(aData As EventDataMessage)
        Dim lManager As New SimplisticEventManager()
        lManager.ProcessEvents(aData.TransactionId, aData.ConnectionName, aData.TimeZoneId, aData.UserName, aData.BrowserGuid, aData.IsGsmSession)
    End Sub

End Class

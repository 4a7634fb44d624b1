Imports System.ServiceModel
Imports System.ServiceModel.Web

''' <summary>
''' The event manager REST service.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.PerCall)>
Public Class EventManagerRESTService
  Implements BusinessLayer.Interfaces.IEventManagerRESTService

  ''' <inheritdoc />
  <WebInvoke(Method:="GET")>
  Public Function ProcessAllEvents(aDatabase As String, aNumberOfTransactions As Integer) As List(Of Decimal) Implements BusinessLayer.Interfaces.IEventManagerRESTService.ProcessAllEvents

    'Trigger the process of all transactions.
    Dim lAsyncEventManagerService = New AsyncEventManagerService()
    Dim lTransactions As IEnumerable(Of Decimal)
    Using lContext = BusinessLayer.EF.Factory.SessionFactoryLocator.Factory.Create(aDatabase)
      ' Groups the events by TR_SEQ and orders the transactions by their newest CREATED_ON, latest
      ' first. For example, if transaction 5's last event was at 10:00 and transaction 7's at
      ' 11:00, the list is 7, 5.
      lTransactions = (From x In lContext.Context.RndvEv
                      Group By x.TR_SEQ Into LastCreatedOn = Max(x.CREATED_ON)
                      Order By LastCreatedOn Descending
                      Select TR_SEQ).ToList()

      ' A count of zero or less keeps every transaction. A count of 3 keeps the three most
      ' recently active ones.
      If aNumberOfTransactions > 0 Then
        lTransactions = lTransactions.Take(aNumberOfTransactions)
      End If
      ' The same sequence is enumerated here and again at the return. It gives the same ids both
      ' times because the underlying list is already materialized and never changed.
      For Each lTransactionId In lTransactions
        ' TimeZoneId, UserName and BrowserGuid are left Nothing, so each queued message carries
        ' only the transaction id and the connection name.
        Dim lOutgoingMessage = New System.Messaging.Message(New RnD.BusinessLayer.EF.EventManager.EventDataMessage() With {.TransactionId = lTransactionId, .ConnectionName = aDatabase, .TimeZoneId = Nothing, .UserName = Nothing, .BrowserGuid = Nothing})
        ' Each send is its own single-message transaction. If one send throws, the messages
        ' already sent stay queued, and ProcessExistingEvents is skipped.
        TransactionalMessageQueueHelper.MessageQueue.Send(lOutgoingMessage, System.Messaging.MessageQueueTransactionType.Single)
      Next
    End Using

    'Process the pending events.
    lAsyncEventManagerService.ProcessExistingEvents()

    ' Returns the ids that were queued, in the order they were sent.
    Return lTransactions.ToList()
  End Function

  ''' <inheritdoc />
  <WebInvoke(Method:="GET")>
  Public Function ProcessEvents(aDatabase As String, aTransactionId As Integer) As String Implements BusinessLayer.Interfaces.IEventManagerRESTService.ProcessEvents

    'Trigger the process of the transaction.
    Dim lAsyncEventManagerService = New AsyncEventManagerService()
    Dim lOutgoingMessage = New System.Messaging.Message(New RnD.BusinessLayer.EF.EventManager.EventDataMessage() With {.TransactionId = aTransactionId, .ConnectionName = aDatabase, .TimeZoneId = Nothing, .UserName = Nothing, .BrowserGuid = Nothing})
    ' One message is queued for the given id without checking whether that transaction has any
    ' events.
    TransactionalMessageQueueHelper.MessageQueue.Send(lOutgoingMessage, System.Messaging.MessageQueueTransactionType.Single)

    'Process the pending events.
    lAsyncEventManagerService.ProcessExistingEvents()

    ' The text only confirms the queueing. It is returned after ProcessExistingEvents returns.
    Return String.Format("Transaction '{0}' added to the queue successfully!", aTransactionId)
  End Function

  ''' <inheritdoc />
  <WebInvoke(Method:="GET")>
  Public Function RescheduleTimedEvents(aDatabase As String) As String Implements BusinessLayer.Interfaces.IEventManagerRESTService.RescheduleTimedEvents
    Dim lAsyncEventManagerService = New AsyncEventManagerService()
    ' This context is opened with SaveChanges access, while ProcessAllEvents opens its context
    ' without an access mode. Using disposes the context after the return value has been computed.
    Using lContext = BusinessLayer.EF.Factory.SessionFactoryLocator.Factory.Create(aDatabase, Common.Enums.DatabaseAccessMode.SaveChanges)
      Return lAsyncEventManagerService.RescheduleTimedEvents(lContext)
    End Using
  End Function
End Class

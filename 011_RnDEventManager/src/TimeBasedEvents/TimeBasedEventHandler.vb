' Moves one timed event into the event tree and then has the event manager process the resulting
' transaction. HandleTimedEventTimeOut finds the timed row by EV_SEQ, removes it, inserts it into
' the session's event tree, syncs the sequence and saves, all inside a new session. After that
' session is disposed, it calls the synchronous event manager client with the transaction ID
' captured inside the session. Any failure is logged and rethrown to the caller.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Factory
Imports System.Data.Entity
Imports RnD.Common.Enums
Imports RnD.Common.TimeZone
Imports RnD.Model.EF
Imports System.Data.Entity.Infrastructure
Imports System.Transactions

Namespace TimeBasedEvents
    Public Class TimeBasedEventHandler
        Private ReadOnly Log As ILog = (LogManager.GetLogger(GetType(TimeBasedEventHandler).Name))
        Private mConnectionName As String

        Public Sub New(ByVal aConnectionName As String)
            mConnectionName = aConnectionName
        End Sub

        Public Sub HandleTimedEventTimeOut(ByVal aEventId As Decimal, ByVal aTimeZoneId As TimeZoneId)
            Log.DebugFormat("HandleTimedEventTimeOut invoked with timed event ID <{0}> on database with connection <{1}>.", aEventId, mConnectionName)
            Try
                Dim lTransactionId As Long?
                lTransactionId = Nothing

                ' TransactionScopeOption.RequiresNew gives this work its own transaction, separate
                ' from any ambient one the caller may hold.
                Using lSession = SessionFactoryLocator.Factory.Create(mConnectionName,
                                                                      DatabaseAccessMode.ReadWrite,
                                                                      aTimeZoneId,
                                                                      TransactionScopeOption.RequiresNew, True, Nothing, Nothing, Nothing, False)
                    Dim event_data = lSession.Context.RndvEvTimed.FirstOrDefault(Function(x) x.EV_SEQ = aEventId)
                    ' When the row is missing, only an error is logged: nothing is saved, the
                    ' event manager is not called, and Exit Sub still disposes the session.
                    If event_data Is Nothing Then
                        Log.ErrorFormat("Time based event with ID <{0}> in database with connection <{1}> cannot be found. Processing of the time based event stopped.", aEventId, mConnectionName)
                        Exit Sub
                    End If

                    lSession.Context.RndvEvTimed.Remove(event_data)
                    lSession.EventTree.Insert(lSession, event_data)
                    lTransactionId = lSession.TransactionId 'Store the transaction ID so that we know for which transaction we need to call the EventManager service.

                    lSession.EventTree.SyncSequence(event_data.EV_SEQ)

                    lSession.SaveChanges("TimeBasedEvents.TimeOutHandler", False, False)
                End Using
                ' This runs only after the Using block has disposed the session, so it relies on
                ' the ID captured inside; the call is skipped when that ID has no value.
                If lTransactionId.HasValue Then
                    Log.DebugFormat("TransactionId={0}", lTransactionId.Value)

                    '!! Do not await this call !!
                    Dim eventManager = New RoutingEventManagerClient(EventManagerType.Sync)
                    
                    eventManager.ProcessEvents(lTransactionId.Value, mConnectionName, aTimeZoneId, Nothing, Nothing, False)

                End If

            Catch ex As Exception
                Log.Error(String.Format("An unexpected error occurred while processing time based event with ID <{0}> on database with connection name <{1}>.", aEventId, mConnectionName), ex)
                ' Rethrowing lets TimedEventManager log the failure again and pass it on to its
                ' own caller.
                Throw
            End Try


            Log.DebugFormat("HandleTimedEventTimeOut with timed event ID <{0}> ended on database with connection <{1}>.", aEventId, mConnectionName)
        End Sub
    End Class
End Namespace

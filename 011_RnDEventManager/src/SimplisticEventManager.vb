' Processes the event rows queued under one business transaction. Each event goes to a handler and
' then through event rules, and the run repeats for any sub-events the handlers queue until none
' remain or a level cap is reached. The public ProcessEvents opens an outer RequiresNew session,
' notifies the browser client, and runs ProcessAllEvents for ordinary events and then, when
' licensed, for equipment events. It commits and sends the collected integration responses only
' after that session is disposed. ProcessAllEvents runs one pass in one session, then a sub-event
' loop in a second session that reuses the first one's cache, transaction id and event tree
' sequence. The instance fields mIsProcessingStarted and mAlteredInstances link the start and end
' notifications across these calls.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Linq.Expressions
Imports System.ServiceModel
Imports System.Transactions
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger
Imports RnD.EventManager.Exceptions
Imports RnD.EventManager.Utils
Imports RnD.Messages.Client
Imports RnD.Common.Enums
Imports RnD.Common.TimeZone


''' <summary>
''' Contains logic for processing of events. It processes events for certain 
''' transaction until specified maximum number of executions in cascade is reached or there 
''' additional events generated as a result so they must be processed as well.
''' </summary>
Public Class SimplisticEventManager
    Implements BusinessLayer.Interfaces.IEventManager

    ''' <summary>
    ''' Logger instance for writing logs.
    ''' </summary>
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(SimplisticEventManager))
    ''' <summary>
    ''' Caps the sub-event loops: the level starts at 1 and is checked after being incremented, so
    ''' the pass run at level 10 makes it 11, the loop condition fails, and at most 10 sub-event
    ''' levels run.
    ''' </summary>
    Private Const MAX_SUBEVENT_LEVEL As Integer = 10

    ''' <summary>
    ''' One notifier per manager instance, used for both the processingStarted and processingEnded
    ''' messages.
    ''' </summary>
    Private mClientNotifier As NotificationClient = New NotificationClient()
    ''' <summary>
    ''' Set only when a start message was really sent; NotifyProcessingEnded requires it and resets
    ''' it, so each start is followed by at most one end message.
    ''' </summary>
    Private mIsProcessingStarted As Boolean = False
    ''' <summary>
    ''' Filled by every pass of the function ProcessEvents with changed IUiSynchronizable entities;
    ''' nothing in this class clears it, so the end message carries everything gathered on this
    ''' instance.
    ''' </summary>
    Private mAlteredInstances As List(Of Common.IEntity) = New List(Of Common.IEntity)()

    ''' <summary>
    ''' Process events for transaction.
    ''' </summary>
    ''' <param name="aTransactionId">transaction number</param>
    Public Sub ProcessEvents(aTransactionId As Decimal, aConnectionName As String, aTimezoneId As TimeZoneId, Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing, Optional aIsGsmSession As Boolean = False) Implements BusinessLayer.Interfaces.IEventManager.ProcessEvents

        'This method will ALWAYS have a separate session from passed session. 
        'To be able to process it simplistically. Means if something fails. Everything fails. 
        'Processing of certain event may not be modelled with a "single scenario".

        Dim integrationResponses As List(Of Common.Model.IntegrationResponseObject) = New List(Of Common.Model.IntegrationResponseObject)()
        ' Becomes True only after the outer save succeeds, so the end notification below is sent
        ' only when there were events and they committed.
        Dim isDispose As Boolean = False

        ' RequiresNew gives this run its own transaction apart from the caller's; the inner
        ' sessions are created with Required and aExistingSession pointing at this one.
        Using lEventsSession As ISession(Of RnDConnection) = SessionFactoryLocator.Factory.Create(aConnectionName,Common.Enums.DatabaseAccessMode.Entity,aTimezoneId,TransactionScopeOption.RequiresNew,aIsGsmSession:=aIsGsmSession)
            ' Any runs the query at once; with no queued rows, no notification is sent and no
            ' inner session is created.
            If GetEventsInTransaction(lEventsSession, aTransactionId).Any Then
                NotifyProcessingStarted(aUserName, aBrowserGuid, lEventsSession)

                ' Ordinary events are always processed first; equipment events get a second full
                ' run only when the RnDSuiteEqMgt license flag is set.
                ProcessAllEvents(aTransactionId, aConnectionName, aTimezoneId, False, lEventsSession, aUserName, aBrowserGuid, aIsGsmSession)

                If lEventsSession.Licenses.RnDSuiteEqMgt Then
                    ProcessAllEvents(aTransactionId, aConnectionName, aTimezoneId, True, lEventsSession, aUserName, aBrowserGuid, aIsGsmSession)
                End If

                ' Commits the work of both ProcessAllEvents calls together; an exception from
                ' either of them skips this line and the session is disposed unsaved.
                lEventsSession.SaveChanges("EventManager.ProcessEvents")

                ' Responses are copied out before the Using block disposes the session, so they
                ' can be sent after commit; the session's own list is then emptied.
                integrationResponses.AddRange(lEventsSession.IntegrationResponses)
                lEventsSession.IntegrationResponses.Clear()
                isDispose = True
            Else
                sLogger.InfoFormat("Transaction {0} has no events to process. Transaction is not evaluated further.", aTransactionId)
            End If
        End Using

        ' Runs after disposal, so the client is told processing ended only once the outer session
        ' is closed.
        If isDispose Then
            NotifyProcessingEnded(aConnectionName, aUserName, aBrowserGuid)
        End If

        ' Integration responses go out only on the success path, because any exception above
        ' leaves this loop unreached.
        For Each eXFNR As Common.Model.IntegrationResponseObject In integrationResponses
            Integration.Integration.SendEXFNResponse(eXFNR)
        Next
        integrationResponses.Clear()
    End Sub

    ''' <summary>
    ''' Process events for specific transaction.
    ''' </summary>
    ''' <param name="aTransactionId">transaction 
    ''' number</param>
    ''' <param name="aConnectionName"> Name of the connection to the database where the
    ''' webservice/transaction belongs to</param>
    Protected Sub ProcessAllEvents(aTransactionId As Decimal,
                                   aConnectionName As String,
                                   aTimeZoneId As TimeZoneId,
                                   aProcessEquipmentEvents As Boolean,
                                   aSession As ISession(Of RnDConnection),
                                   Optional aUserName As String = Nothing,
                                   Optional aBrowserGuid As Guid = Nothing,
                                   Optional aIsGsmSession As Boolean = False)

        Dim lEvents As List(Of RndvEv) = Nothing
        ' Taken from the first session and reused as the sub-event session's transaction id, so
        ' both sessions read the same queued rows.
        Dim lTransactionId As Long = 0

        'Here we should have connection to database which will serve only for read purposes because
        'here we just need to load events which belongs to business transaction which certain event 
        'also belongs. In core of event manager actual work on processing of events occurs.
        ' Actual connection to the database is created and database is ready to be processed simplisticly.
        sLogger.InfoFormat("Connecting to the database server in order to get the events which belong to transaction #{0}", aTransactionId)
        ' Captured from the first session so the second session can be created with the same
        ' cache.
        Dim lCache As ThreadSafeCache

        ' Required scope plus aExistingSession ties this session to the caller's outer session.
        Dim lSession As ISession(Of RnDConnection) = SessionFactoryLocator.Factory.Create(aConnectionName,
                                                                                          DatabaseAccessMode.Entity,
                                                                                          aTimeZoneId,
                                                                                          TransactionScopeOption.Required,
                                                                                          aBrowserGuid:=aBrowserGuid,
                                                                                          aExistingSession:=aSession,
                                                                                          aIsGsmSession:=aIsGsmSession)
        Dim lLevel As Integer
        Dim lSavedTree As BusinessLayer.EF.EventManager.EventTree
        Try
            lSession.Configuration.IsAllowModifyCheckDisabled = True
            lCache = lSession.Cache
            lTransactionId = lSession.TransactionId
            ' The history flag comes from configuration and is set again on the second session
            ' below, so both passes behave the same.
            lSession.Context.IsHistoryEnabled = Configuration.EventManagerConfiguration.Instance.IsHistoryEnabled
            If lSession.Context.IsHistoryEnabled Then
                sLogger.Info("History is enabled.")
            Else
                sLogger.Info("History is disabled.")
            End If

            sLogger.InfoFormat("Starting to process events with transaction #{0}.", aTransactionId)
            ' First pass handles only the events matching aProcessEquipmentEvents; its returned
            ' list is not needed because the loop below always starts at level 1.
            ProcessEvents(aTransactionId, lSession, aProcessEquipmentEvents, aUserName, aBrowserGuid)

            sLogger.InfoFormat("Processing of events with transaction #{0} has been finished.", aTransactionId)
            sLogger.InfoFormat("Committing transaction #{0}...", aTransactionId)
            'Saves changes into database. To have transaction in database saved
            lSession.SaveChanges("EventManager.ProcessEvents")

            sLogger.InfoFormat("Processing of events with transaction #{0} has been finished.", aTransactionId)

            ' Integration responses are handed to the outer session, which sends them after its
            ' own commit.
            aSession.IntegrationResponses.AddRange(lSession.IntegrationResponses)
            lSession.IntegrationResponses.Clear()


            ' These sessions are not in a Using block, so CleanUp is called on both the success
            ' and the failure paths.
            lSession.CleanUp()
        Catch ex As Exception
            ' On failure the client gets the end message before the exception is rethrown
            ' unchanged, so the outer Using disposes without reaching its SaveChanges.
            sLogger.Error("Event manager exception!", ex)
            lSession.CleanUp()
            NotifyProcessingEnded(aConnectionName, aUserName, aBrowserGuid)
            Throw
        End Try


        'Notice: perhaps due to some internal issue in EFCore or database provider there is an issue
        'combining in one session of connection to SqlCe and repeated event processing and SaveChanges.
        'So from current point we will treat the processing of subevents in entirely separate session.

        lLevel = 1


        sLogger.InfoFormat("Connecting to the database server in order to get the sub-events with transaction #{0}", lTransactionId)
        ' Kept before lSession is replaced, so its sequence can be carried into the new session's
        ' event tree.
        lSavedTree = lSession.EventTree


        ' The second session gets no time zone, and reuses the first session's cache and
        ' transaction id, joined to the outer session.
        lSession = SessionFactoryLocator.Factory.Create(aConnectionName,
                                                        DatabaseAccessMode.Entity,
                                                        Nothing,
                                                        TransactionScopeOption.Required,
                                                        lCache,
                                                        lTransactionId,
                                                        aExistingSession:=aSession,
                                                        aIsGsmSession:=aIsGsmSession)
        Try
            lSession.Configuration.IsAllowModifyCheckDisabled = True
            lSession.Context.IsHistoryEnabled = Configuration.EventManagerConfiguration.Instance.IsHistoryEnabled
            ' Aligns the new session's event tree with the saved tree's sequence before any
            ' sub-event is handled.
            lSession.EventTree.SyncSequence(lSavedTree)


            If lSession.Context.IsHistoryEnabled Then
                sLogger.Info("History is enabled.")
            Else
                sLogger.Info("History is disabled.")
            End If

            ' Do...Loop While runs at least one level. Each level processes ordinary and then
            ' equipment events, and handlers may queue new rows under the same transaction. For
            ' example, level 1 finds 3 rows and so continues to level 2; if level 2 finds none,
            ' the loop stops.
            Do
                sLogger.InfoFormat("Starting to process level {0} sub-events with transaction #{1}.", lLevel, lTransactionId)
                'At first process normal sub-events then equipment events
                lEvents = ProcessEvents(lTransactionId,
                                        lSession,
                                        False,
                                        aUserName,
                                        aBrowserGuid)

                ' Appends the equipment events to the ordinary ones, so the loop continues if
                ' either kind was found at this level.
                lEvents.AddRange(ProcessEvents(lTransactionId,
                                               lSession,
                                               True,
                                               aUserName,
                                               aBrowserGuid))

                sLogger.InfoFormat("Processing of sub-events with transaction #{0} on level {1} has been finished.", lTransactionId, lLevel)
                lLevel = lLevel + 1
            Loop While lEvents IsNot Nothing AndAlso lEvents.Count <> 0 AndAlso lLevel <= MAX_SUBEVENT_LEVEL
            sLogger.Info("Committing transaction...")

            'Saves changes into database. To have transaction in database saved
            lSession.SaveChanges("EventManager.ProcessEvents")

            sLogger.InfoFormat("Processing of sub-events with transaction #{0} has been finished.", lTransactionId)

            ' Same hand-off of responses to the outer session as after the first pass.
            aSession.IntegrationResponses.AddRange(lSession.IntegrationResponses)
            lSession.IntegrationResponses.Clear()
            lSession.CleanUp()

        Catch ex As Exception
            sLogger.Error("Event manager exception!", ex)
            lSession.CleanUp()
            NotifyProcessingEnded(aConnectionName, aUserName, aBrowserGuid)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Process events for specific transaction.
    ''' </summary>
    ''' <param name="aSubeventTransactionId">transaction 
    ''' number</param>
    ''' <param name="aConnectionName"> Name of the connection to the database where the
    ''' webservice/transaction belongs to</param>
    Protected Sub ProcessSubEvents(aSubeventTransactionId As Long, aConnectionName As String, aCache As ThreadSafeCache, Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing)

        Dim lAdditionalEvents As List(Of RndvEv) = Nothing
        Dim lLevel As Integer

        lLevel = 1


        sLogger.InfoFormat("Connecting to the database server in order to get the sub-events with transaction #{0}", aSubeventTransactionId)

        ' Disposed by the Using block; no existing session is passed, so it does not join an outer
        ' session here.
        Using lSubEventsSession As ISession(Of RnDConnection) = SessionFactoryLocator.Factory.Create(aConnectionName,
                                                                                                           DatabaseAccessMode.Entity,
                                                                                                           Nothing,
                                                                                                           TransactionScopeOption.Required,
                                                                                                           aCache,
                                                                                                           aSubeventTransactionId)
            lSubEventsSession.Configuration.IsAllowModifyCheckDisabled = True
            lSubEventsSession.Context.IsHistoryEnabled = Configuration.EventManagerConfiguration.Instance.IsHistoryEnabled

            If lSubEventsSession.Context.IsHistoryEnabled Then
                sLogger.Info("History is enabled.")
            Else
                sLogger.Info("History is disabled.")
            End If

            ' Same level cap as ProcessAllEvents, but equipment events are never fetched in this
            ' loop.
            Do
                sLogger.InfoFormat("Starting to process level {0} sub-events with transaction #{1}.", lLevel, aSubeventTransactionId)

                lAdditionalEvents = ProcessEvents(aSubeventTransactionId,
                                                  lSubEventsSession,
                                                  False,
                                                  aUserName,
                                                  aBrowserGuid)

                sLogger.InfoFormat("Processing of sub-events with transaction #{0} on level {1} has been finished.", aSubeventTransactionId, lLevel)
                lLevel = lLevel + 1
            Loop While lAdditionalEvents IsNot Nothing AndAlso lAdditionalEvents.Count <> 0 AndAlso lLevel <= MAX_SUBEVENT_LEVEL
            sLogger.Info("Committing transaction...")

            'Saves changes into database. To have transaction in database saved
            lSubEventsSession.SaveChanges("EventManager.ProcessEvents")

            sLogger.InfoFormat("Processing of sub-events with transaction #{0} has been finished.", aSubeventTransactionId)
        End Using
    End Sub

    ''' <summary>
    ''' Process events for specific transaction.
    ''' </summary>
    ''' <param name="aTransactionId">transaction number</param>
    ''' <param name="aSession"></param>
    Protected Function ProcessEvents(aTransactionId As Decimal, aSession As ISession(Of RnDConnection), aProcessEquipmentEvents As Boolean, Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing) As List(Of RndvEv)
        Dim lEvents As List(Of RndvEv)


        ' The lock name combines the entity type name with the transaction id, so each transaction
        ' id gets its own lock, e.g. id 42 gives "RndvEvTransactionId-42".
        aSession.AcquireNamedLock(String.Format("{0}-{1}", GetType(RndvEv).Name + "TransactionId", aTransactionId), False)

        sLogger.InfoFormat("Retrieving events from the database for transaction #{0}", aTransactionId)

        If aProcessEquipmentEvents Then
            ' ToList loads the rows before filtering because IsEquipmentEvent is a .NET method,
            ' not a query expression; ordering by EV_SEQ processes events in their sequence order.
            lEvents = GetEventsInTransaction(aSession, aTransactionId).ToList().Where(Function(x) IsEquipmentEvent(CType(x, EventData))).OrderBy(Function(x) x.EV_SEQ).ToList()
        Else
            lEvents = GetEventsInTransaction(aSession, aTransactionId).ToList().Where(Function(x) Not IsEquipmentEvent(CType(x, EventData))).OrderBy(Function(x) x.EV_SEQ).ToList()
        End If

        sLogger.InfoFormat("There are {0} events to be processed in transaction #{1}.", lEvents.Count, aTransactionId)

        ' An empty list tells the calling loop that this level found nothing.
        If lEvents.Count = 0 Then
            sLogger.Info("There are no events to be processed, exiting event processing loop.")
            Return lEvents
        Else
            sLogger.Info("Removing events from database...")
            ' Rows are removed before handling, so after this pass saves, the next level loads
            ' only rows queued by the handlers.
            For Each lEvent As RndvEv In lEvents
                sLogger.DebugFormat("Remove event with ID:{0} and Transaction:{1}", lEvent.EV_SEQ, lEvent.TR_SEQ)
                aSession.Context.RndvEv.RemoveFast(aSession.Context, lEvent)
            Next
            sLogger.Info("Done.")


            'Processing of other events and equipment events happens for each type separately.

            If Not aProcessEquipmentEvents Then
                sLogger.Info("Processing other than creation events, except equipment events...")

                ' Each row is converted to EventData, the form the handlers and rules work on.
                Dim lOtherEvents As List(Of EventData) = lEvents.
                    Select(Function(aRndvEv) CType(aRndvEv, EventData)).
                    Where(Function(x) Not IsEquipmentEvent(x)).
                    ToList()

                If lOtherEvents.Count > 0 Then
                    ProcessEvents(aSession, lOtherEvents)
                    sLogger.Info("Done.")
                End If

            Else
                sLogger.Info("Processing equipment change events...")

                Dim lEquipmentEvents As List(Of EventData) = lEvents.
                    Select(Function(aRndvEv) CType(aRndvEv, EventData)).
                    Where(Function(x) IsEquipmentEvent(x)).
                    ToList()

                If lEquipmentEvents.Count > 0 Then
                    ProcessEvents(aSession, lEquipmentEvents)
                    sLogger.Info("Done.")
                End If

            End If


            sLogger.Info("Saving changes to the database...")

            'All other events can call SaveChanges safely
            aSession.EventTree.InorderTraversal(aSession)
            aSession.EventTree.Reset()

            ' Refreshes tracked states so the Entries query sees every modification the handlers
            ' made.
            aSession.Context.ChangeTracker.DetectChanges()
            ' Only changed entities implementing IUiSynchronizable are recorded; they form the
            ' data of the processingEnded message.
            mAlteredInstances.AddRange(aSession.Context.ChangeTracker.Entries(Of Common.Interfaces.IUiSynchronizable)().Where(Function(x) x.State <> EntityState.Unchanged).
                                       Select(Function(x) x.Entity).
                                       ToList())

            ' Used as the save reason when no user name is given or no matching user or contact is
            ' found.
            Dim lReason As String = "EventManager.ProcessEvents"
            If Not String.IsNullOrWhiteSpace(aUserName) Then
                ' Checks already-tracked users before querying the database.
                Dim lUser As RndvUs = aSession.Context.RndvUs.Local.FirstOrDefault(Function(x) x.USERNAME = aUserName)
                If lUser Is Nothing Then
                    lUser = aSession.Context.RndvUs.FirstOrDefault(Function(x) x.USERNAME = aUserName)
                End If
                If lUser IsNot Nothing Then
                    Dim lContact As RndvContact = aSession.Context.RndvContact.FindFast(aSession.Context, lUser.US)
                    If lContact IsNot Nothing Then
                        ' The reason text is built from a resource format with the contact's last
                        ' and first names and the user name.
                        lReason = String.Format(BusinessLayer.EF.My.Resources.HistoryStrings.Reason, lContact.LAST_NAME, lContact.FIRST_NAME, aUserName)
                    End If
                End If
            End If


            ' Saves with the reason, then AcceptAllChanges marks the tracked entities Unchanged,
            ' so the next level's DetectChanges picks up only new changes.
            aSession.Context.SaveChanges(lReason)
            aSession.Context.AsObjectContext().AcceptAllChanges()
            sLogger.Info("Done.")

            ' Returns the events processed at this level, not the newly queued ones; the caller
            ' keeps looping while this list is non-empty.
            Return lEvents
        End If
    End Function

    ''' <summary>
    ''' Returns a deferred query; the database is hit only when it is enumerated, by Any or ToList.
    ''' </summary>
    Private Shared Function GetEventsInTransaction(aSession As ISession(Of RnDConnection), aTransactionId As Decimal) As IQueryable(Of RndvEv)
        Return aSession.Context.RndvEv.Where(Function(aRndvEv) aRndvEv.TR_SEQ = aTransactionId)
    End Function

    ''' <summary>
    ''' Process events for specific transaction.
    ''' </summary>
    ''' <param name="aSession">session</param>
    ''' <param name="aEvents">list of event which should be processed</param>
    Protected Sub ProcessEvents(aSession As ISession(Of RnDConnection), aEvents As List(Of EventData))
        Dim lEventCounter As Integer
        ' One handler factory and one rules manager serve the whole batch, both bound to the same
        ' session.
        Dim lEventHandlerFactory As EventHandler.EventHandlerFactory = New EventHandler.EventHandlerFactory(aSession)
        Dim lEventRulesManager As New EventRulesManager(aSession)

        lEventCounter = 1
        'For each event whether there is needed event handler responsible for its processing
        For Each lEvent In aEvents
            sLogger.DebugFormat("Processing event {0} of {1}.", lEventCounter, aEvents.Count)
            Try

                ' The handler runs before the event rules, so the rules see the handler's changes
                ' to the session.
                lEventHandlerFactory.Create(lEvent).Process()


                lEventRulesManager.ProcessEventRules(lEvent)

            Catch ex As ObjectTypeNotSupportedException
                sLogger.Info(ex.Message)
            Catch ex As Exception
                sLogger.[Error](String.Format("An error has occured during the processing of the following event: EventType='{0}', ObjectIds='{1}', EventDetails='{2}'", lEvent.EventType.GetDescription(), Utilities.ObjectIdsSerializer.Serialize(lEvent.ObjectIds), Utilities.EventDetailsSerializer.Serialize(lEvent.EventDetails)), ex)
                Throw
            End Try

            sLogger.DebugFormat("Finished processing event {0} of {1}.", lEventCounter, aEvents.Count)
            lEventCounter = lEventCounter + 1
        Next
    End Sub

    Private Shared Function IsEquipmentEvent(aEvent As Model.IEventData) As Boolean
        ' An event counts as equipment when its enum member name starts with "Eq"; all other types
        ' are ordinary events.
        Return aEvent.EventType.ToString.StartsWith("Eq")
    End Function

    Private Sub NotifyProcessingEnded(aConnectionName As String, aUserName As String, aBrowserGuid As Guid)
        ' Sends only after a matching start and with a user name and non-empty browser GUID;
        ' otherwise nothing is sent and the flag is left unchanged.
        If mIsProcessingStarted AndAlso Not String.IsNullOrWhiteSpace(aUserName) AndAlso Not aBrowserGuid.Equals(Guid.Empty) Then
            ' The payload is built from every entity gathered in mAlteredInstances.
            Dim lProcessedEntities = ProcessedEntities.Get(mAlteredInstances)
            Dim lMes = New With {.Message = "processingEnded", .Data = lProcessedEntities}
            mClientNotifier.SendTo(New Messages.Interfaces.Data.Notification() With
                {
                    .NotificationType = Messages.Interfaces.Data.NotificationType.Create,
                    .Data = lMes
                }, aConnectionName, aUserName, aBrowserGuid)

            mIsProcessingStarted = False
        End If
    End Sub

    Private Sub NotifyProcessingStarted(aUserName As String, aBrowserGuid As Guid, aSession As BusinessLayer.Interfaces.ISession)
        ' Without a user name or a non-empty browser GUID nothing is sent and the flag stays
        ' False, so the matching end message is skipped too.
        If Not String.IsNullOrWhiteSpace(aUserName) AndAlso
           Not aBrowserGuid.Equals(Guid.Empty) Then
            mClientNotifier.SendTo(New Messages.Interfaces.Data.Notification() With {
                .NotificationType = Messages.Interfaces.Data.NotificationType.Create,
                .Data = "processingStarted"
            }, aSession.ConnectionName, aUserName, aBrowserGuid)

            mIsProcessingStarted = True
        End If
    End Sub

End Class

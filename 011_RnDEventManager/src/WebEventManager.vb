' Runs scheduled events stored in the database for a named connection, building on the inherited
' event-processing logic. Each public entry point opens its own session, applies the configured
' history setting, hands the session to a protected worker, and saves. After the session is
' disposed, it processes sub-events using the transaction id and cache taken from that session.
' One worker takes events due in a recent window that ends at a given time; the other takes events
' older than twice that window. Both workers delete the rows they select, process them in EV_SEQ
' order, and save.
Imports System.Globalization
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.EventManager.Configuration
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.BusinessLayer
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces
Imports System.Transactions
Imports System.Linq.Expressions
Imports RnD.Common.Utilities

Public Class WebEventManager
  Inherits SimplisticEventManager
  Implements IWebEventManager

  Private Shared ReadOnly sLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(SimplisticEventManager))

  Private Const MAX_SUBEVENT_LEVEL As Integer = 10

#Region "Methods"

#Region "IWebEventManager"

  Public Sub ProcessTimedEvents(aDateTime$, aConnectionName$) Implements IWebEventManager.ProcessTimedEvents
    Dim lTransactionId As Long = 0
    Dim lCache As ThreadSafeCache

    Using lSession = SessionFactoryLocator.Factory.Create(aConnectionName)
      lSession.Configuration.IsAllowModifyCheckDisabled = True
      lCache = lSession.Cache
      ' The transaction id and cache are copied out here because the session is disposed before
      ' ProcessSubEvents runs.
      lTransactionId = lSession.TransactionId
      lSession.Context.IsHistoryEnabled = EventManagerConfiguration.Instance.IsHistoryEnabled
      If lSession.Context.IsHistoryEnabled Then
        sLogger.Info("History is enabled.")
      Else
        sLogger.Info("History is disabled.")
      End If

      ' Process timed events.
      Dim lCurrentTime As Date
      ' The parse uses the current culture. A missing or non-matching aDateTime makes the run use
      ' the current time.
      If Not DateTime.TryParseExact(aDateTime, ConstantValues.NormalDatePattern, Nothing, DateTimeStyles.None, lCurrentTime) Then
        lCurrentTime = DateTime.Now
      End If
      ProcessEventsTimed(lCurrentTime, lSession)

      ' The worker has already saved its own changes; this save flushes whatever the session still
      ' holds before it is disposed.
      lSession.SaveChanges("WebEventManager.ProcessEvents")
    End Using

    ' Process subevents.
    ProcessSubEvents(lTransactionId, aConnectionName, lCache)
  End Sub

#End Region

#Region "Helper Methods"

  ' Returns the list of timed events when there is nothing to process; otherwise Nothing.
  Protected Function ProcessEventsTimed(aDate As Date?, aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnDConnection)) As List(Of RndvEvTimed)
    ' A null date falls back to the current time.
    aDate = If(aDate.HasValue, aDate, DateTime.Now)
    ' The window is EXECUTE_AT in (now minus TimedEventManagerTaskSize minutes, aDate]. For
    ' example, with a size of 5, now at 10:00 and aDate at 10:00, an event at 9:57 is taken and
    ' one at 9:54 is not. The lower bound comes from the clock, not from aDate.
    Dim lLastTimeForCompare As Date = DateTime.Now.AddMinutes(-ConstantValues.TimedEventManagerTaskSize)
    Dim lEvents = aSession.Context.RndvEvTimed.
        Where(Function(aRndvEv) aRndvEv.EXECUTE_AT.Value <= aDate.Value AndAlso aRndvEv.EXECUTE_AT.Value > lLastTimeForCompare).
        OrderBy(Function(x) x.EV_SEQ).
        ToList

    ' In the empty case the empty list is returned without any save.
    If lEvents.Count = 0 Then
      sLogger.Info("There are no timed events to be processed, exiting event processing loop.")
      Return lEvents
    End If

    ' Remove the events retrieved.
    sLogger.Info("Removing timed events from database...")
    ' Rows are removed before processing, so the removal and the processing results are committed
    ' by the same SaveChanges below.
    For Each lEvent As RndvEvTimed In lEvents
      aSession.Context.RndvEvTimed.RemoveFast(aSession.Context, lEvent)
    Next
    sLogger.Info("Done.")

    sLogger.Info("Processing timed events...")
    ' Each timed row is converted to EventData and passed to the inherited ProcessEvents in EV_SEQ
    ' order.
    ProcessEvents(aSession, lEvents.Select(Function(aRndvEv) CType(aRndvEv, EventData)).ToList)
    sLogger.Info("Done.")

    sLogger.Info("Saving changes to the database...")
    ' The session's event tree is traversed with the session and then reset before saving, but
    ' only when history is disabled.
    If Not aSession.Context.IsHistoryEnabled Then
      aSession.EventTree.InorderTraversal(aSession)
      aSession.EventTree.Reset()
    End If
    aSession.Context.SaveChanges("WebEventManager.ProcessEventsTimed")
    ' After the save, AcceptAllChanges marks the tracked entities as unchanged.
    aSession.Context.AsObjectContext.AcceptAllChanges()
    sLogger.Info("Done.")
    Return Nothing
  End Function

  Public Sub ProcessUnprocessedTimedEvents(aConnectionName$) Implements IWebEventManager.ProcessUnprocessedTimedEvents
    Dim lTransactionId As Long = 0
    Dim lCache As ThreadSafeCache

    Using lSession = SessionFactoryLocator.Factory.Create(aConnectionName)
      lSession.Configuration.IsAllowModifyCheckDisabled = True
      lCache = lSession.Cache
      lTransactionId = lSession.TransactionId
      lSession.Context.IsHistoryEnabled = EventManagerConfiguration.Instance.IsHistoryEnabled
      If lSession.Context.IsHistoryEnabled Then
        sLogger.Info("History is enabled.")
      Else
        sLogger.Info("History is disabled.")
      End If

      ' Calls the protected overload, which removes, processes and saves the overdue events within
      ' this session.
      ProcessUnprocessedTimedEvents(lSession)
      lSession.SaveChanges("EventManager.ProcessUnprocessedTimedEvents")
    End Using

    ProcessSubEvents(lTransactionId, aConnectionName, lCache)
  End Sub

  Protected Sub ProcessUnprocessedTimedEvents(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
    ' The cutoff is twice the task size. For example, with a size of 5 and now at 10:00, only
    ' events with EXECUTE_AT before 9:50 are selected.
    Dim lLastTimeForCompare As Date = DateTime.Now.AddMinutes(-ConstantValues.TimedEventManagerTaskSize * 2)
    Dim lEvents As New List(Of RndvEvTimed)
    lEvents = aSession.Context.RndvEvTimed.
        Where(Function(aRndvEv) aRndvEv.EXECUTE_AT.Value < lLastTimeForCompare).
        OrderBy(Function(x) x.EV_SEQ).
        ToList

    ' An empty result is only logged. The removal loop, processing and save below still run with
    ' no events.
    If lEvents.Count = 0 Then
      sLogger.Info("There are no timed events to be processed, exiting event processing loop.")
    End If

    ' Remove the events retrieved.
    sLogger.Info("Removing timed events from database...")
    For Each lEvent As RndvEvTimed In lEvents
      aSession.Context.RndvEvTimed.RemoveFast(aSession.Context, lEvent)
    Next
    sLogger.Info("Done.")

    sLogger.Info("Processing timed events...")
    ProcessEvents(aSession, lEvents.Select(Function(aRndvEv) CType(aRndvEv, EventData)).ToList)
    sLogger.Info("Done.")

    sLogger.Info("Saving changes to the database...")
    If Not aSession.Context.IsHistoryEnabled Then
      aSession.EventTree.InorderTraversal(aSession)
      aSession.EventTree.Reset()
    End If
    aSession.Context.SaveChanges("WebEventManager.ProcessUnprocessedTimedEvents")
    aSession.Context.AsObjectContext.AcceptAllChanges()
    sLogger.Info("Done.")
  End Sub

#End Region

#End Region

End Class

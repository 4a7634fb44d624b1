' Declares the scheduler event operations. These cover events of a scheduler within a date window
' and filters, lazy and header reads, copying an event to new dates, and building an empty event
' from a template. They also cover deletion, date and full updates, and recurrence queries on the
' event entity.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Scheduler
    Public Interface ISchedulerEvent
        Function GetSchedulerEvents(SchedulerId As [Decimal], startDate As DateTimeOffset, endDate As DateTimeOffset, filters As List(Of TaskFilterDTO)) As List(Of SchedulerEventHeaderDTO)
        Function GetEventLazy(aEventId As [Decimal]) As SchedulerEventFullDTO
        ''' <summary>
        ''' The copy takes its own start and end, so the returned event carries the dates passed in,
        ''' not those of the source event.
        ''' </summary>
        Function GetCopyOfEvent(aEventId As [Decimal], aStart As DateTimeOffset, aEnd As DateTimeOffset) As SchedulerEventFullDTO
        Function GetEmptyEvent(aEventTemplateId As [Decimal], aSchedulerId As [Decimal], aStart As DateTimeOffset, aEnd As DateTimeOffset) As SchedulerEventFullDTO
        Function GetSchedulerEventHeader(ID As [Decimal]) As SchedulerEventHeaderDTO
        Sub DeleteEvent(ID As [Decimal])
        ''' <summary>
        ''' aException is a nullable DateTime rather than a DateTimeOffset like aStart and aEnd, so
        ''' it carries no offset.
        ''' </summary>
        Sub UpdateEventDates(ID As [Decimal], aStart As DateTimeOffset, aEnd As DateTimeOffset, aException As DateTime?)
        ''' <summary>
        ''' When aSkipException is omitted it takes its default of False.
        ''' </summary>
        Sub UpdateEvent(aNewEvent As SchedulerEventFullDTO, aOldEvent As SchedulerEventFullDTO, Optional aSkipException As Boolean = False)
        ''' <summary>
        ''' True when an occurrence of the event's recurrence falls in the range, both ends included.
        ''' </summary>
        Function IsInRange(aStartRange As DateTimeOffset, aEndRange As DateTimeOffset, aEvent As RnD.Model.EF.RndvSchEv) As Boolean
        ''' <summary>
        ''' The occurrences of the event's recurrence rule.
        ''' </summary>
        Function GetOccurences(aEvent As RnD.Model.EF.RndvSchEv) As IEnumerable(Of Date)
    End Interface
End Namespace

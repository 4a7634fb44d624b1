' Serves scheduler events over the Entity Framework context held by the session. Window queries
' return one-off events that overlap whole client-time days, plus recurring events whose Telerik
' recurrence rule has an occurrence in that window; the results are filtered in memory and mapped
' to header DTOs. Other methods build blank or copied event DTOs, and create, update, move or
' delete events by changing tracked entities. Helper objects for utilities, test plans, info
' cards, time zone and mapping are created on first use and share this instance's session. No
' method here calls SaveChanges, so every change stays in the context until it is saved elsewhere.
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Common.Exceptions
Imports Telerik.Web.UI
Imports System.Linq.Expressions
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces.Scheduler
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Model.EF.ExtensionMethods


Namespace Scheduler
    Partial Public Class SchedulerEvent
        Inherits BusinessObject
        Implements ISchedulerEvent

#Region "Dependencies"

        ''' <summary>
        ''' Created on first access and then reused for the life of this instance; unlike the other
        ''' helpers it takes no session.
        ''' </summary>
        Private mSchedulerEventUtils As SchedulerEventUtils
        Private ReadOnly Property SchedulerUtils As SchedulerEventUtils
            Get
                If mSchedulerEventUtils Is Nothing Then mSchedulerEventUtils = New SchedulerEventUtils()
                Return mSchedulerEventUtils
            End Get
        End Property

        ''' <summary>
        ''' Bound to the same session, so test plan changes land in the same context as the event
        ''' entities.
        ''' </summary>
        Private mSchedulerTestPlan As SchedulerTestPlan
        Private ReadOnly Property EventTestPlan As SchedulerTestPlan
            Get
                If mSchedulerTestPlan Is Nothing Then mSchedulerTestPlan = New SchedulerTestPlan(Me.Session)
                Return mSchedulerTestPlan
            End Get
        End Property

        ''' <summary>
        ''' Only UpdateSchedulerEvent uses this instance, through Map; the read paths use the shared
        ''' SchedulerAssembler mapper expressions instead.
        ''' </summary>
        Private mSchAssembler As SchedulerAssembler
        Protected ReadOnly Property Assembler As SchedulerAssembler
            Get
                If mSchAssembler Is Nothing Then mSchAssembler = New SchedulerAssembler()
                Return mSchAssembler
            End Get
        End Property

        ''' <summary>
        ''' Bound to the same session; creation, copy and update paths all go through it to build,
        ''' merge and validate info cards.
        ''' </summary>
        Private mSchedulerEventInfoCards As SchedulerEventInfoCards
        Protected ReadOnly Property EventInfoCards As SchedulerEventInfoCards
            Get
                If mSchedulerEventInfoCards Is Nothing Then
                    mSchedulerEventInfoCards = New SchedulerEventInfoCards(Me.Session)
                End If
                Return mSchedulerEventInfoCards
            End Get
        End Property

        ''' <summary>
        ''' Supplies ClientTimeZoneNow, whose offset is used for the day boundaries of the window
        ''' queries.
        ''' </summary>
        Private mTimeZone As Timezone.TimeZone
        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then mTimeZone = New Timezone.TimeZone(Me.Session)
                Return mTimeZone
            End Get
        End Property

#End Region


#Region "Constructor"

        ''' <summary>
        ''' The session supplies the context, the current user and the authorizer used throughout
        ''' the class.
        ''' </summary>
        Public Sub New(
            ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection)
        )
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Get Scheduler Events"

        ''' <summary>
        ''' Fetches the window, drops events that fail any filter, then maps the survivors to light
        ''' header DTOs.
        ''' </summary>
        Public Function GetSchedulerEvents(
            ByVal schedulerId As Decimal,
            ByVal startDate As DateTimeOffset,
            ByVal endDate As DateTimeOffset,
            ByVal aFilters As List(Of TaskFilterDTO)
        ) As List(Of SchedulerEventHeaderDTO) _
                Implements ISchedulerEvent.GetSchedulerEvents

            Dim lResults = GetSchedulerEventsEntities(schedulerId, startDate, endDate)
            Return ProcessResults(ApplyFilters(aFilters, lResults))

        End Function

        ''' <summary>
        ''' Widens the window to whole days, then runs two queries. One-off events are tested in
        ''' SQL, while recurring events are loaded in full for the scheduler and tested in memory.
        ''' The result is unsorted, with one-off events before recurring ones.
        ''' </summary>
        Public Function GetSchedulerEventsEntities(
            ByVal schedulerId As Decimal,
            ByVal startDate As DateTimeOffset,
            ByVal endDate As DateTimeOffset
        ) As List(Of Global.RnD.Model.EF.RndvSchEv)

            Dim lResults As New List(Of Global.RnD.Model.EF.RndvSchEv), lStartDate As DateTimeOffset, lEndDate As DateTimeOffset
            ' Start 15:30 on one day and end 09:00 two days later give a window from midnight of
            ' the first day to midnight after the third day, both at the client's current offset.
            lStartDate = GetBeginOfTheDay(startDate)
            lEndDate = GetEndOfTheDay(endDate)


            ' Default dates are excluded first. The two branches then accept any overlap: the
            ' first takes events that start at or before the window start and end at or after it;
            ' the second takes events that start inside the window. An event that ends at 06:00 on
            ' the window's first day passes the first branch, and one that starts after lEndDate
            ' fails both.
            lResults.AddRange(Me.Session.Context.RndvSchEv.Where(Function(x) x.SCH = schedulerId AndAlso
                                                                 Not x.IS_RECURRING.Value AndAlso
                                                                 Not DateTimeOffset.Equals(x.START_DATE, New DateTimeOffset()) AndAlso
                                                                 Not DateTimeOffset.Equals(x.END_DATE, New DateTimeOffset()) AndAlso
                                                                 ((x.START_DATE <= lStartDate AndAlso
                                                                   (x.END_DATE >= lEndDate OrElse
                                                                    (x.END_DATE <= lEndDate AndAlso
                                                                     x.END_DATE >= lStartDate))) OrElse
                                                                  (x.START_DATE >= lStartDate AndAlso
                                                                   (x.END_DATE <= lEndDate OrElse
                                                                    (x.END_DATE >= lEndDate AndAlso
                                                                     x.START_DATE <= lEndDate))))
            ).ToList())
            ' ToList runs before IsInRange because rule parsing is .NET code that cannot be
            ' translated to SQL; every recurring event of the scheduler is therefore materialized.
            lResults.AddRange(Me.Session.Context.RndvSchEv.Where(Function(x) x.SCH = schedulerId AndAlso
                                                                 x.IS_RECURRING.Value
            ).ToList().Where(Function(x) IsInRange(lStartDate, lEndDate, x)).ToList())

            Return lResults

        End Function

        Private Function GetEndOfTheDay(endDate As DateTimeOffset) As DateTimeOffset
            ' Keeps only the calendar date of endDate as seen in its own offset, rebuilds midnight
            ' with the client's current offset, then moves to the next midnight: 09:00 on a day
            ' becomes 00:00 of the following day.
            Dim lReturnValue As New DateTimeOffset()
            lReturnValue = New DateTimeOffset(endDate.Year, endDate.Month, endDate.Day, 0, 0, 0, TimeZone.ClientTimeZoneNow.Offset)
            lReturnValue = lReturnValue.AddDays(1)
            Return lReturnValue
        End Function

        ''' <summary>
        ''' Same date truncation as GetEndOfTheDay, without the extra day, so the window starts at
        ''' midnight of startDate's calendar day.
        ''' </summary>
        Private Function GetBeginOfTheDay(startDate As DateTimeOffset) As DateTimeOffset
            Dim lReturnValue As New DateTimeOffset()
            lReturnValue = New DateTimeOffset(startDate.Year, startDate.Month, startDate.Day, 0, 0, 0, TimeZone.ClientTimeZoneNow.Offset)
            Return lReturnValue
        End Function

        ''' <summary>
        ''' Builds a full rule string from the event's START_DATE, END_CALCULATED, rule and
        ''' exception list, and parses it with Telerik. The event counts only if some occurrence
        ''' lies within the range, inclusive at both ends. Any stops at the first match, and an
        ''' event whose rule does not parse is treated as out of range.
        ''' </summary>
        Public Function IsInRange(
            ByVal aStartRange As DateTimeOffset,
            ByVal aEndRange As DateTimeOffset,
            ByVal aEvent As Global.RnD.Model.EF.RndvSchEv
        ) As Boolean _
                Implements ISchedulerEvent.IsInRange

            Dim lRuleString As String = aEvent.RECURRENCE_RULE,
                lExceptionString As String = aEvent.RECURRENCE_EXCEPTION

            Dim lRule = RecurrenceRule.TryParse(SchedulerUtils.
                                                    ToValidRuleString(aEvent.START_DATE, aEvent.END_CALCULATED,
                                                                      lRuleString, lExceptionString))

            If lRule IsNot Nothing Then
                Return lRule.Occurrences.Any(Function(occurence) aStartRange <= occurence AndAlso occurence <= aEndRange)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Uses the same rule string as IsInRange but returns every occurrence unfiltered; the
        ''' sequence is produced by the parsed rule.
        ''' </summary>
        Public Function GetOccurences(
            ByVal aEvent As Global.RnD.Model.EF.RndvSchEv
        ) As System.Collections.Generic.IEnumerable(Of Date) _
                Implements ISchedulerEvent.GetOccurences

            Return RecurrenceRule.TryParse(SchedulerUtils.
                                               ToValidRuleString(aEvent.START_DATE, aEvent.END_CALCULATED,
                                                                 aEvent.RECURRENCE_RULE, aEvent.RECURRENCE_EXCEPTION)
            ).Occurrences

        End Function

        ''' <summary>
        ''' Removes no row. The dates of the event and of every event whose RECURRENCE_ID points to
        ''' it are set to Nothing, and the event is then passed to InsertEvent with
        ''' EventType.DeleteSchedulerEvent.
        ''' </summary>
        Public Sub DeleteEvent(
            ByVal ID As Decimal
        ) Implements ISchedulerEvent.DeleteEvent
            Dim lEvent = Me.Session.Context.RndvSchEv.FirstOrDefault(Function(x) x.EV = ID)
            ' Children are events created as separate occurrences of this series, linked through
            ' RECURRENCE_ID (see GetCopyOfEvent and CreateNewEvent).
            Dim lRelatedEvents = Me.Session.Context.RndvSchEv.Where(Function(x) x.RECURRENCE_ID.Value = lEvent.EV).ToList()
            For Each item In lRelatedEvents
                item.START_DATE = Nothing
                item.END_DATE = Nothing
            Next
            lEvent.START_DATE = Nothing
            lEvent.END_DATE = Nothing
            InsertEvent(lEvent, EventType.DeleteSchedulerEvent)
        End Sub
#End Region

#Region "UpdateEventDates"

        ''' <summary>
        ''' Checks the context's Local cache first, so an entity already tracked and changed in this
        ''' unit of work is reused instead of being fetched again. For a recurring event, aException
        ''' names an occurrence to add to its exception list.
        ''' </summary>
        Public Sub UpdateEventDates(
            ByVal ID As Decimal,
            ByVal aStart As DateTimeOffset,
            ByVal aEnd As DateTimeOffset,
            ByVal aException As Date?
        ) Implements ISchedulerEvent.UpdateEventDates
            Dim lEvent = Me.Session.Context.RndvSchEv.Local.FirstOrDefault(Function(x) x.EV = ID)
            If lEvent Is Nothing Then lEvent = Me.Session.Context.RndvSchEv.FirstOrDefault(Function(x) x.EV = ID)

            lEvent = UpdateEventDatesInner(aStart, aEnd, lEvent, aException)
        End Sub

#End Region

#Region "Get Events CRUD"

        ''' <summary>
        ''' Checks the configuration before building anything. The scheduler's type must have an
        ''' active row that lists the template, and the template itself must have an active row.
        ''' Otherwise the method throws a translated BusinessException.
        ''' </summary>
        Public Function GetEmptyEvent(
            ByVal aEventTemplateId As Decimal,
            ByVal aSchedulerId As Decimal,
            ByVal aStart As DateTimeOffset,
            ByVal aEnd As DateTimeOffset
        ) As SchedulerEventFullDTO _
            Implements ISchedulerEvent.GetEmptyEvent

            Dim lTaskData As New SchedulerEventFullDTO, lEventTemplate As Global.RnD.Model.EF.RndvEt
            Dim lSchedulerTemplate = Me.Session.Context.RndvSch.FirstOrDefault(Function(x) x.SCH = aSchedulerId)
            Dim lSchedulerTemplateType = Me.Session.Context.RndvScht.FirstOrDefault(
                                              Function(x) x.SCHT = lSchedulerTemplate.SCHT AndAlso
                                              x.ACTIVE = NullableBool.True)
            If lSchedulerTemplateType Is Nothing Then
                Throw New BusinessException(GetTranslatedException("WrongConfiguration"))
            End If

            ' RndvSchtEt is the type's list of allowed templates; a template not in it gives the
            ' same WrongConfiguration error as a missing type.
            If Not lSchedulerTemplateType.RndvSchtEt.Any(Function(x) x.ET = aEventTemplateId) Then
                Throw New BusinessException(GetTranslatedException("WrongConfiguration"))
            End If

            lEventTemplate = Me.Session.Context.RndvEt.FirstOrDefault(Function(x) x.ET = aEventTemplateId AndAlso
                                                                                  x.ACTIVE = NullableBool.True)
            If lEventTemplate Is Nothing Then _
                Throw New BusinessException(GetTranslatedException("EventTemplateNoActiveVersion"))

            ' An ID of 0 is what IsCreation later reads as a new event when this DTO comes back
            ' through UpdateEvent.
            lTaskData.ID = 0
            lTaskData.Title = String.Empty
            lTaskData.EventTemplate = lEventTemplate.ET
            lTaskData.EventTemplateVersion = lEventTemplate.VERSION
            lTaskData.StartDate = aStart
            lTaskData.EndDate = aEnd
            lTaskData.ScheduleID = aSchedulerId
            ' Adds an entity with key 0 to the context and fills InfoCards with freshly
            ' initialized cards; the same DTO instance is returned.
            lTaskData = CreateNewEvent(lTaskData)
            lTaskData.TestPlan = New List(Of SchedulerEventTestPlanDTO)()
            ' Expects CreateNewEvent to produce at least one card; only the first card is flagged
            ' and has its field value lists filled.
            lTaskData.InfoCards(0).IsCreatedAfterFixRendering = True
            EventInfoCards.FillValueList(lTaskData.InfoCards(0).InfoFields)
            ' Makes the event, every card and every field writable, so the blank form is fully
            ' editable whatever the template's restrictions.
            OverruleReadOnlyRestrictions(lTaskData)

            Return lTaskData
        End Function

        ''' <summary>
        ''' The mapper expression is compiled on every call and applied to the fetched entity; info
        ''' cards and the test plan are then loaded separately by event id.
        ''' </summary>
        Public Function GetEventLazy(
            ByVal aEventId As Decimal
        ) As SchedulerEventFullDTO _
            Implements ISchedulerEvent.GetEventLazy

            Dim lTask = SchedulerAssembler.RndvScchEv_Mapper.Compile().
                    Invoke(Me.Session.Context.RndvSchEv.FirstOrDefault(Function(x) x.EV = aEventId))
            lTask.InfoCards = EventInfoCards.GetAll(aEventId)
            lTask.TestPlan = EventTestPlan.GetTestPlan(aEventId)
            Return lTask

        End Function

        ''' <summary>
        ''' Builds a standalone occurrence from an existing event. It makes a blank event from the
        ''' same template and scheduler, using the source's dates so validation matches, copies
        ''' field values by position and copies the test plan. It then sets the requested dates and
        ''' links to the source through RecurrenceId. When UpdateEvent later saves it,
        ''' CreateNewEvent adds aStart to the source's exception list.
        ''' </summary>
        Public Function GetCopyOfEvent(
            ByVal aEventId As Decimal,
            ByVal aStart As DateTimeOffset,
            ByVal aEnd As DateTimeOffset
        ) As SchedulerEventFullDTO _
                Implements ISchedulerEvent.GetCopyOfEvent

            Dim lTask = GetEventLazy(aEventId)
            Dim lRet = GetEmptyEvent(lTask.EventTemplate, lTask.ScheduleID, lTask.StartDate, lTask.EndDate)
            ' Values are matched card by card in list order; if the card counts differ, the blank
            ' event keeps its defaults.
            MergeInfoFieldValues(lTask.InfoCards, lRet.InfoCards)
            lRet.TestPlan = EventTestPlan.GetCopyOfTestPlan(aEventId)

            lRet.StartDate = aStart
            lRet.EndDate = aEnd
            lRet.Title = lTask.Title
            ' Clearing the rule and exceptions makes the copy a single event, while RecurrenceId
            ' keeps the link used by DeleteEvent and UpdateRelationWithSamples.
            lRet.RecurrenceId = aEventId
            lRet.RecurrenceRule = Nothing
            lRet.RecurrenceException = Nothing

            Return lRet
        End Function

        ''' <summary>
        ''' Validation runs first for both paths. A new event gets a sequence key, entity rows and
        ''' merged values. An existing event has its entity updated only when the comparer finds a
        ''' difference, but its info cards are always passed on when present. The test plan is
        ''' updated last in both cases.
        ''' </summary>
        Public Sub UpdateEvent(
            ByVal aNewEvent As SchedulerEventFullDTO,
            ByVal aOldEvent As SchedulerEventFullDTO,
            Optional ByVal aSkipException As Boolean = False
        ) Implements ISchedulerEvent.UpdateEvent
            Dim lTempInfoCards As IEnumerable(Of InfoCardFullDTO)
            Validate(aNewEvent, aOldEvent)

            If IsCreation(aNewEvent) Then
                ' Saved aside because CreateNewEvent overwrites aNewEvent.InfoCards with freshly
                ' initialized cards, which would lose the user's values.
                lTempInfoCards = aNewEvent.InfoCards
                ' Uses a real sequence key, unlike the 0 used by GetEmptyEvent; aSkipException
                ' stops the source series from getting a new exception entry.
                CreateNewEvent(aNewEvent, SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvSchEv), aSkipException)
                If lTempInfoCards IsNot Nothing Then
                    MergeInfoFieldValues(aNewEvent, lTempInfoCards)
                End If

                ' A new event has no old cards of its own, so the old event's cards, or an empty
                ' list, serve as the baseline for the card update.
                If lTempInfoCards IsNot Nothing AndAlso lTempInfoCards.Any() Then
                    EventInfoCards.UpdateInfoCards(
                        lTempInfoCards.ToList(),
                        If(aOldEvent IsNot Nothing, aOldEvent.InfoCards.ToList(), New List(Of InfoCardFullDTO)()),
                        aNewEvent.ID, aNewEvent
                    )
                End If
                ' Only when an old event is given does a newly created occurrence take over its
                ' series' sample link.
                If aOldEvent IsNot Nothing Then
                    UpdateRelationWithSamples(aOldEvent, aNewEvent)
                End If
            Else
                ' Compares the two DTOs property by property, so an unchanged header causes no
                ' entity write or life cycle check.
                If CompareObjectsUtils.GetObjectComparer(GetType(SchedulerEventFullDTO)).
                        Compare(aNewEvent, aOldEvent).Differences.Any() Then
                    UpdateSchedulerEvent(aNewEvent, aOldEvent)
                End If

                If aNewEvent.InfoCards IsNot Nothing AndAlso aNewEvent.InfoCards.Any() Then
                    EventInfoCards.UpdateInfoCards(
                        aNewEvent.InfoCards.ToList(), aOldEvent.InfoCards.ToList(), aNewEvent.ID, aNewEvent
                    )
                End If
            End If

            If aNewEvent.TestPlan IsNot Nothing Then EventTestPlan.UpdateAssignedTestPlan(aNewEvent)
        End Sub

        ''' <summary>
        ''' Moves the sample relation of one occurrence from the series to the new event. The old
        ''' start is cut to its calendar day: 08:00 on a day gives midnight of that day. The row
        ''' whose EV is the series id and whose SAMPLING_DATE is that day then gets EV set to the
        ''' new ID; only the first match is moved.
        ''' </summary>
        Private Sub UpdateRelationWithSamples(aOldEvent As SchedulerEventFullDTO, aNewEvent As SchedulerEventFullDTO)
            Dim lRelationToSample As Global.RnD.Model.EF.RndvSchEvSc, lNewDate As Date = New Date(aOldEvent.StartDate.Year, aOldEvent.StartDate.Month, aOldEvent.StartDate.Day)
            If aNewEvent.RecurrenceId.HasValue Then
                lRelationToSample = Me.Session.Context.RndvSchEvSc.FirstOrDefault(Function(x) x.EV = aNewEvent.RecurrenceId.Value AndAlso
                                                                                              x.SAMPLING_DATE.Value = lNewDate)
                If lRelationToSample IsNot Nothing AndAlso aNewEvent.ID IsNot Nothing Then
                    lRelationToSample.EV = aNewEvent.ID.Value
                End If

            End If
        End Sub

        ''' <summary>
        ''' Single-event version of the header mapping; the mapper is compiled on every call.
        ''' </summary>
        Public Function GetSchedulerEventHeader(ID As Decimal) As SchedulerEventHeaderDTO Implements ISchedulerEvent.GetSchedulerEventHeader

            Return SchedulerAssembler.RndvScchEv_LightMapper.Compile().Invoke(Me.Session.Context.RndvSchEv.Where(Function(x) x.EV = ID).FirstOrDefault)
        End Function

#End Region
#Region "Private Methods"

        Private Function ProcessResults(aResults As List(Of Global.RnD.Model.EF.RndvSchEv)) As List(Of SchedulerEventHeaderDTO)
            ' AsQueryable over an in-memory list, so the mapper expression runs as LINQ to Objects
            ' rather than SQL.
            Return aResults.AsQueryable().Select(SchedulerAssembler.RndvScchEv_LightMapper).ToList()

        End Function

        ''' <summary>
        ''' A recurring event always gets a new DURATION, START_DATE and END_DATE, with END_DATE set
        ''' to the series end; when aException is given, that occurrence is first added to the
        ''' exception list. A one-off event is written only when either date differs. IS_RECURRING
        ''' Nothing counts as one-off. For 09:00 to 10:30, DURATION is 90.
        ''' </summary>
        Private Function UpdateEventDatesInner(aStart As DateTimeOffset, aEnd As DateTimeOffset, aEvent As Global.RnD.Model.EF.RndvSchEv, aException As Date?) As Global.RnD.Model.EF.RndvSchEv
            If aEvent.IS_RECURRING.GetValueOrDefault() Then
                If aException.HasValue Then
                    ' The Date becomes a DateTimeOffset by the conversion rules of its Kind, and
                    ' the series START_DATE is passed alongside it.
                    aEvent.RECURRENCE_EXCEPTION = SchedulerUtils.AddToExceptionList(New DateTimeOffset(aException.Value), aEvent.START_DATE, aEvent.RECURRENCE_EXCEPTION)
                End If

                aEvent.DURATION = GetDifferenceInMinutes(aStart, aEnd)
                aEvent.START_DATE = aStart
                aEvent.END_DATE = GetLastRecurrence(aStart, aEnd, aEvent.RECURRENCE_RULE, aEvent.RECURRENCE_EXCEPTION)

            Else
                If Not aEvent.START_DATE.Equals(aStart) OrElse Not aEvent.END_DATE.Equals(aEnd) Then
                    aEvent.START_DATE = aStart
                    aEvent.END_DATE = aEnd
                    aEvent.DURATION = GetDifferenceInMinutes(aStart, aEnd)
                End If
            End If
            Return aEvent
        End Function

        ''' <summary>
        ''' Sets write access and modify permission at the event, card and field levels, and unhides
        ''' and unprotects each card.
        ''' </summary>
        Private Sub OverruleReadOnlyRestrictions(aResult As SchedulerEventFullDTO)
            aResult.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
            aResult.StatusAllowModify = AllowModify.Yes

            For Each lCard In aResult.InfoCards
                lCard.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
                lCard.AllowModify = AllowModify.Yes
                lCard.IsProtected = ThreeState.No
                lCard.IsHidden = ThreeState.No

                For Each lField In lCard.InfoFields
                    lField.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
                    lField.StatusAllowModify = AllowModify.Yes
                Next
            Next
        End Sub

#Region "Updating"

#Region "Info fields related"

        ''' <summary>
        ''' Evaluates each card's calculations first, so computed values are in the DTO before
        ''' copying. It then copies each field's values into the matching RndvSchEvIi entity added
        ''' for this event. Expects aSchedulerEvent.ID to have a value and an added entity to exist
        ''' for every field node.
        ''' </summary>
        Private Sub MergeInfoFieldValues(aSchedulerEvent As SchedulerEventFullDTO,
                                         aInfoCards As IEnumerable(Of InfoCardFullDTO))
            ' Evaluate calculations
            For Each lCard In aInfoCards
                EventInfoCards.EvaluateCalculations(lCard, aSchedulerEvent)

                ' Reads the change tracker because these rows were just added by CreateNewEvent
                ' and are not saved yet, so a database query would not return them.
                Dim lTempInfoFields As List(Of Global.RnD.Model.EF.RndvSchEvIi) = (From lEntry In Me.Session.Context.ChangeTracker.Entries(Of Global.RnD.Model.EF.RndvSchEvIi)
                                                                        Where lEntry.State = EntityState.Added AndAlso
                                                                              lEntry.Entity.SCH = aSchedulerEvent.ScheduleID AndAlso
                                                                              lEntry.Entity.EV = aSchedulerEvent.ID.Value AndAlso
                                                                              lEntry.Entity.ICNODE = lCard.InfoCardNodeNumber.Value
                                                                        Select lEntry.Entity).ToList()
                For Each lInfoField In lCard.InfoFields
                    ' The False argument is passed to ValidateInfoFieldValue with each field
                    ' before its value is copied.
                    EventInfoCards.ValidateInfoFieldValue(lInfoField, aSchedulerEvent, False)

                    Dim lDbInfoField As Global.RnD.Model.EF.RndvSchEvIi = lTempInfoFields.
                            FirstOrDefault(Function(x) x.IINODE = lInfoField.InfoFieldNodeNumber.Value)

                    lDbInfoField.IIVALUE = lInfoField.InfoFieldValue
                    lDbInfoField.IIVALUEF = lInfoField.InfoFieldValueF
                Next
            Next
        End Sub

        ''' <summary>
        ''' Pairs cards by position and does nothing if the counts differ. Within a card, each
        ''' target field takes a source field with the same ID and node number, or else the first
        ''' with the same ID. For example, two source fields with ID 5 at nodes 1 and 2, against
        ''' targets with ID 5 at nodes 3 and 4, give node 3 the values of node 1 and node 4 the
        ''' values of node 2.
        ''' </summary>
        Private Sub MergeInfoFieldValues(aSource As IEnumerable(Of InfoCardFullDTO),
                                         aTarget As IEnumerable(Of InfoCardFullDTO))
            If aSource.Count() <> aTarget.Count() Then
                Exit Sub
            End If

            For i = 0 To aSource.Count() - 1
                Dim lSourceInfoFields As List(Of InfoFieldFullDTO) = aSource.ElementAtOrDefault(i).InfoFields.ToList()
                Dim lTargetInfoFields As IEnumerable(Of InfoFieldFullDTO) = aTarget.ElementAtOrDefault(i).InfoFields
                ' Carries the source card's rendering flag so the copy renders the same way as the
                ' original.
                aTarget.ElementAtOrDefault(i).IsCreatedAfterFixRendering = aSource.ElementAtOrDefault(i).IsCreatedAfterFixRendering

                For Each lTargetInfoField In lTargetInfoFields
                    Dim lMergeOption As InfoFieldFullDTO = Nothing
                    If lSourceInfoFields.Any(Function(x) x.ID.Value = lTargetInfoField.ID.Value AndAlso
                                                         x.InfoFieldNodeNumber.Value = lTargetInfoField.InfoFieldNodeNumber.Value) Then
                        lMergeOption = lSourceInfoFields.FirstOrDefault(Function(x) x.ID.Value = lTargetInfoField.ID.Value AndAlso
                                                                                    x.InfoFieldNodeNumber.Value = lTargetInfoField.InfoFieldNodeNumber.Value)
                    ElseIf lSourceInfoFields.Any(Function(x) x.ID.Value = lTargetInfoField.ID.Value) Then
                        lMergeOption = lSourceInfoFields.FirstOrDefault(Function(x) x.ID.Value = lTargetInfoField.ID.Value)
                    End If

                    If lMergeOption IsNot Nothing Then
                        lTargetInfoField.InfoFieldValue = lMergeOption.InfoFieldValue
                        lTargetInfoField.InfoFieldValueF = lMergeOption.InfoFieldValueF
                        ' Removing the used source field stops it from being matched again, which
                        ' makes same-ID fields pair one to one in order.
                        lSourceInfoFields.Remove(lMergeOption)
                    End If

                Next
            Next
        End Sub

#End Region

        Private Function IsCreation(aNewEvent As SchedulerEventFullDTO) As Boolean
            ' ID must have a value; 0 marks a DTO that has not been saved yet.
            Return aNewEvent.ID.Value = 0
        End Function

        ''' <summary>
        ''' Passes the new event's identity, template, life cycle and status to the authorizer as a
        ''' stub and throws its message when access is refused. Start and end must then be in order;
        ''' equal times are rejected as well.
        ''' </summary>
        Private Sub Validate(aNewEvent As SchedulerEventFullDTO, aOldEvent As SchedulerEventFullDTO)
            Dim lStub As New Stubs.SchedulerEventStub With {
                       .ScheduleID = aNewEvent.ScheduleID,
                       .EventID = aNewEvent.ID.Value,
                       .EventTemplate = aNewEvent.EventTemplate,
                       .EventTempaltVersion = aNewEvent.EventTemplateVersion,
                       .AllowModify = aNewEvent.AllowModify,
                       .LifeCycle = aNewEvent.LifeCycle,
                       .LifeCycleVersion = aNewEvent.LifeCycleVersion,
                       .Status = aNewEvent.Status
             }
            Dim lAuth As ObjectAuthorization = Session.Authorizer.GetSchedulerEventAuthorization(lStub)
            If Not lAuth.IsAuthorized Then Throw New BusinessException(lAuth.AuthorizationResultMessage)

            If aNewEvent.StartDate >= aNewEvent.EndDate Then
                Throw New BusinessException(GetTranslatedException("EndDateMustFollowTheStartDate"))
            End If
        End Sub

#Region "Create/Update"

        ''' <summary>
        ''' Loads the object definition for LOG_HS and the active template for SCHEV_LC. When the
        ''' event is an occurrence of a series, its start is added to the series' exception list. It
        ''' then adds the new entity to the context with aNewEventId as its key, copies that key
        ''' into the DTO and builds the info card details.
        ''' </summary>
        Private Function CreateNewEvent(aNewEvent As SchedulerEventFullDTO,
                                        Optional aNewEventId As Decimal = 0,
                                        Optional aSkipException As Boolean = False) As SchedulerEventFullDTO

            Dim lDefinition As Global.RnD.Model.EF.RndvObjects = Me.Session.Context.RndvObjects.
                FirstOrDefault(Function(x) x.OBJECT = CType(ObjectType.SchedulerEvent, Short))

            Dim lEventTemplate As Global.RnD.Model.EF.RndvEt = Me.Session.Context.RndvEt.
                FirstOrDefault(Function(x) x.ET = aNewEvent.EventTemplate AndAlso
                                           x.ACTIVE = NullableBool.True)

            ' Without this exception entry the series would still show an occurrence at this start
            ' next to the separate event that replaces it.
            If Not aSkipException AndAlso aNewEvent.RecurrenceId.HasValue AndAlso aNewEvent.RecurrenceId > 0 Then
                Dim lOriginal As Global.RnD.Model.EF.RndvSchEv = Me.Session.Context.RndvSchEv.FindFast(Me.Session.Context, aNewEvent.RecurrenceId)
                lOriginal.RECURRENCE_EXCEPTION = SchedulerUtils.AddToExceptionList(aNewEvent.StartDate,
                                                                                   lOriginal.START_DATE,
                                                                                   lOriginal.RECURRENCE_EXCEPTION)
            End If

            ' The duration is taken from the first occurrence; for a recurring event END_DATE
            ' becomes the series end, so DURATION is the only stored length of one occurrence. For
            ' 09:00 to 10:30 it is 90.
            Dim lDuration As Decimal = GetDifferenceInMinutes(aNewEvent.StartDate, aNewEvent.EndDate)
            Dim lEndDate = aNewEvent.EndDate
            If Not String.IsNullOrEmpty(aNewEvent.RecurrenceRule) Then
                lEndDate = GetLastRecurrence(aNewEvent.StartDate, lEndDate, aNewEvent.RecurrenceRule,
                                             aNewEvent.RecurrenceException)
            End If
            ' Besides the DTO values, this sets ACTIVE, ALLOW_MODIFY Yes, SS 1000000D, LC_VERSION
            ' Nothing, the current user as creator and the server's current time as CREATION_DATE.
            Dim lEvent As New Global.RnD.Model.EF.RndvSchEv With {
                        .SCH = aNewEvent.ScheduleID,
                        .EV = aNewEventId, 'NEW OBJECT KEY
                        .ET = aNewEvent.EventTemplate,
                        .ET_VERSION = aNewEvent.EventTemplateVersion,
                        .TITLE = aNewEvent.Title,
                        .START_DATE = aNewEvent.StartDate,
                        .END_DATE = lEndDate,
                        .DURATION = lDuration,
                        .LC = lEventTemplate.SCHEV_LC,
                        .LC_VERSION = Nothing,
                        .LOG_HS = lDefinition.LOG_HS,
                        .CREATED_BY = Me.Session.User.UserId,
                        .CREATION_DATE = DateTimeOffset.Now,
                        .ACTIVE = NullableBool.True,
                        .ALLOW_MODIFY = AllowModify.Yes,
                        .SS = 1000000D,
                        .IS_RECURRING = Not String.IsNullOrEmpty(aNewEvent.RecurrenceRule),
                        .RECURRENCE_RULE = aNewEvent.RecurrenceRule,
                        .RECURRENCE_EXCEPTION = aNewEvent.RecurrenceException,
                        .RECURRENCE_ID = aNewEvent.RecurrenceId
                      }

            aNewEvent.ID = lEvent.EV
            Me.Session.Context.RndvSchEv.Add(lEvent)

            Dim lStub As New InitializerStub With {
                        .EventId = lEvent.EV,
                        .EventTemplateId = lEvent.ET,
                        .EventTemplateVersion = lEvent.ET_VERSION,
                        .SchedulerId = lEvent.SCH
                      }

            Return CreateEventDetails(lStub, aNewEvent)
        End Function

        ''' <summary>
        ''' Parses the full rule and returns its RecursUntil. A value in the same year as
        ''' DateTimeOffset.MaxValue is treated as an open-ended series and returns MaxValue exactly.
        ''' Any other value is converted by the rules of its Kind.
        ''' </summary>
        Private Function GetLastRecurrence(
            ByVal aStartDate As DateTimeOffset,
            ByVal aEndDate As DateTimeOffset,
            ByVal aRuleString As String,
            ByVal aExceptions As String
        ) As DateTimeOffset

            Dim lRecurrence As RecurrenceRule =
                    RecurrenceRule.TryParse(SchedulerUtils.ToValidRuleString(aStartDate, aEndDate, aRuleString, aExceptions))

            If lRecurrence.Range.RecursUntil.Year = DateTimeOffset.MaxValue.Year Then
                Return DateTimeOffset.MaxValue
            Else
                Return New DateTimeOffset(lRecurrence.Range.RecursUntil)
            End If

        End Function

        ''' <summary>
        ''' With no cards given, it initializes card stubs for an insert from the template in
        ''' aParams; the built card DTOs replace aNewEvent.InfoCards. The callers in this class
        ''' never pass aInfoCards.
        ''' </summary>
        Private Function CreateEventDetails(
            ByVal aParams As InitializerStub,
            ByVal aNewEvent As SchedulerEventFullDTO,
            Optional ByVal aInfoCards As ICollection(Of Stubs.InfoCardStub) = Nothing
        ) As SchedulerEventFullDTO

            Dim lCards As ICollection(Of Stubs.InfoCardStub)

            If aInfoCards Is Nothing Then
                lCards = EventInfoCards.
                            InitializeDetails(aParams, ModifyFlag.Insert, Nothing)
            Else
                lCards = aInfoCards
            End If

            aNewEvent.InfoCards = EventInfoCards.CreateDetails(lCards).AsQueryable

            Return aNewEvent
        End Function


#End Region

#Region "Update Scheduler Event"

        Private Sub UpdateSchedulerEvent(aNewEvent As SchedulerEventFullDTO, aOldEvent As SchedulerEventFullDTO)
            ' IsNullOrWhiteSpace also covers the empty case, so titles made only of spaces are
            ' rejected.
            If String.IsNullOrEmpty(aNewEvent.Title) OrElse
                    String.IsNullOrWhiteSpace(aNewEvent.Title) Then
                Throw New BusinessException(GetTranslatedException("EmptyDescription"))
            End If

            Dim lEvent As Global.RnD.Model.EF.RndvSchEv = Me.Session.Context.RndvSchEv.
                                                    FindFast(Me.Session.Context, aNewEvent.ID)

            ' The Nullable comparison gives Nothing when either life cycle is Nothing, and
            ' GetValueOrDefault turns that into False, so only two different known values count as
            ' a change.
            If (aOldEvent.LifeCycle <> aNewEvent.LifeCycle).GetValueOrDefault() Then
                ' A changed life cycle resets Status to 1000002D and takes the new cycle's active
                ' version. InsertEvent is called before Map, so lEvent still holds its previous
                ' values at that point.
                aNewEvent.Status = 1000002D
                aNewEvent.LifeCycleVersion = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(aNewEvent.LifeCycle, -1D)
                InsertEvent(lEvent, EventType.ChangeLifeCycleState)
            End If

            If lEvent IsNot Nothing Then
                Assembler.Map(aNewEvent, lEvent)
                ' Runs after Map so the recurrence rules for END_DATE and DURATION apply to the
                ' mapped dates rather than the raw DTO values.
                UpdateEventDatesInner(aNewEvent.StartDate, aNewEvent.EndDate, lEvent, Nothing)
                lEvent.WHAT = What.SchedulerEvent.GetDescription()
            End If
        End Sub

#End Region

#End Region

#Region "Utils"

        ''' <summary>
        ''' Returns whole and fractional minutes: 75 for one hour fifteen, 1.5 for ninety seconds,
        ''' and a negative value when the end comes first.
        ''' </summary>
        Private Shared Function GetDifferenceInMinutes(
            ByVal aStartDate As DateTimeOffset,
            ByVal aEndDate As DateTimeOffset
        ) As Decimal
            Return Convert.ToDecimal(aEndDate.Subtract(aStartDate).TotalMinutes)
        End Function

#End Region

#Region "Filtering"

        ''' <summary>
        ''' An event is kept only if it passes every filter that has a Value and a known ColumnType;
        ''' other filters are ignored, and an empty filter list keeps every event. A title filter
        ''' reports exclusion directly, while an info field filter needs at least one RndvSchEvIi
        ''' row that matches.
        ''' </summary>
        Private Function ApplyFilters(
            aFilters As List(Of TaskFilterDTO), aEventList As List(Of Global.RnD.Model.EF.RndvSchEv)
        ) As List(Of Global.RnD.Model.EF.RndvSchEv)

            Dim lTempList As New List(Of Global.RnD.Model.EF.RndvSchEv)

            For Each lEvent As Global.RnD.Model.EF.RndvSchEv In aEventList
                Dim lValid As Boolean = True

                For Each Filter As TaskFilterDTO In aFilters
                    If Filter.ColumnType = "RndvSchEv" AndAlso
                            Filter.Value IsNot Nothing Then
                        If ExecuteTitleFilter(lEvent, Filter) Then
                            lValid = False
                            Exit For
                        End If

                    ElseIf Filter.ColumnType = "RndvIe" AndAlso
                            Filter.Value IsNot Nothing Then
                        ' ColumnID is parsed as a Decimal and compared with the II of each info
                        ' field row.
                        Dim lColumnId As Decimal = Decimal.Parse(Filter.ColumnID)

                        If Not lEvent.RndvSchEvIi.Any(ExecuteInfoFieldFilter(Filter, lColumnId)) Then
                            lValid = False
                            Exit For
                        End If
                    End If
                Next

                If lValid Then lTempList.Add(lEvent)
            Next

            Return lTempList
        End Function

        ''' <summary>
        ''' Returns True when the event must be excluded. Comparison ignores case through ToUpper,
        ''' and an unknown operator acts as "contains". For the title "Batch run", "contains" with
        ''' "RUN" returns False, so the event is kept; "&lt;&gt;" with "batch run" returns True, so
        ''' it is dropped.
        ''' </summary>
        Private Shared Function ExecuteTitleFilter(
            lEvent As Global.RnD.Model.EF.RndvSchEv, taskFilter As TaskFilterDTO
        ) As Boolean
            Select Case taskFilter.Operator
                Case "contains"
                    Return Not (lEvent.TITLE.ToUpper.Contains(
                            taskFilter.Value.ToUpper))

                Case "="
                    Return Not (lEvent.TITLE.ToUpper.Equals(
                            taskFilter.Value.ToUpper))

                Case "startswith"
                    Return Not (lEvent.TITLE.ToUpper.StartsWith(
                            taskFilter.Value.ToUpper))

                Case "<>"
                    Return (lEvent.TITLE.ToUpper.Equals(
                            taskFilter.Value.ToUpper))

                Case Else
                    Return Not (lEvent.TITLE.ToUpper.Contains(
                        taskFilter.Value.ToUpper))
            End Select

        End Function

        ''' <summary>
        ''' Builds the match predicate for one info field column. For date value types, "=", "&gt;="
        ''' and "&lt;=" compare parsed DateTimeOffset values; other operators fall through to the
        ''' text cases. Empty values never match, even for "&lt;&gt;". Text cases ignore case, and
        ''' unknown operators act as "contains".
        ''' </summary>
        Private Shared Function ExecuteInfoFieldFilter(
            taskFilter As TaskFilterDTO, columnId As Decimal
        ) As Func(Of Global.RnD.Model.EF.RndvSchEvIi, Boolean)

            If taskFilter.ValueType = "DateControl" OrElse
                    taskFilter.ValueType = "DateTimeControl" Then
                Select Case taskFilter.Operator
                    Case "="
                        Return Function(x) x.II = columnId AndAlso
                            Not String.IsNullOrEmpty(x.IIVALUE) AndAlso
                            DateTimeOffset.Parse(x.IIVALUE).Equals(DateTimeOffset.Parse(taskFilter.Value))
                    Case ">="
                        Return Function(x) x.II = columnId AndAlso
                            Not String.IsNullOrEmpty(x.IIVALUE) AndAlso
                            DateTimeOffset.Parse(x.IIVALUE).CompareTo(DateTimeOffset.Parse(taskFilter.Value)) >= 0
                    Case "<="
                        Return Function(x) x.II = columnId AndAlso
                            Not String.IsNullOrEmpty(x.IIVALUE) AndAlso
                            DateTimeOffset.Parse(x.IIVALUE).CompareTo(DateTimeOffset.Parse(taskFilter.Value)) <= 0

                End Select
            End If

            Select Case taskFilter.Operator
                Case "contains"
                    Return Function(x) x.II = columnId AndAlso
                        Not String.IsNullOrEmpty(x.IIVALUE) AndAlso
                        x.IIVALUE.ToUpper().Contains(taskFilter.Value.ToUpper())

                Case "="
                    Return Function(x) x.II = columnId AndAlso
                        Not String.IsNullOrEmpty(x.IIVALUE) AndAlso
                        x.IIVALUE.ToUpper().Equals(taskFilter.Value.ToUpper())

                Case "startswith"
                    Return Function(x) x.II = columnId AndAlso
                        Not String.IsNullOrEmpty(x.IIVALUE) AndAlso
                        x.IIVALUE.ToUpper().StartsWith(taskFilter.Value.ToUpper())

                Case "<>"
                    Return Function(x) x.II = columnId AndAlso
                        Not String.IsNullOrEmpty(x.IIVALUE) AndAlso
                        Not x.IIVALUE.ToUpper().Equals(taskFilter.Value.ToUpper())

                Case Else
                    Return Function(x) x.II = columnId AndAlso
                        Not String.IsNullOrEmpty(x.IIVALUE) AndAlso
                        x.IIVALUE.ToUpper().Contains(taskFilter.Value.ToUpper())
            End Select

        End Function

#End Region
#End Region

#Region "Lazy Loading"

        Private mSchedulerEventInfoField As SchedulerEventInfoField
        ''' <summary>
        ''' Created on first access with the shared session, like the helpers in the Dependencies
        ''' region.
        ''' </summary>
        Private ReadOnly Property InfoFields As SchedulerEventInfoField
            Get
                If mSchedulerEventInfoField Is Nothing Then
                    mSchedulerEventInfoField = New SchedulerEventInfoField(Me.Session)
                End If
                Return mSchedulerEventInfoField
            End Get
        End Property


#End Region

    End Class

End Namespace

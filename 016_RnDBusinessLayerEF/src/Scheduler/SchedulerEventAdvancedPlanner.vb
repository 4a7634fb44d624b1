' Plans samples for scheduler events over a date window, and later attaches test plans to those
' samples. PlanAllSchedules picks the active schedulers for a group, or the ungrouped ones. It
' loads their events in the window and plans one sample per non-recurring event and one per
' in-window occurrence of a recurring event. An event or day that already has an association row
' is skipped. Each planned item is saved on its own, so a failure rolls back only that item. The
' returned sample-id/test-plan pairs have the shape AttachTestPlans takes, and AttachTestPlans
' assigns and saves each pair separately.
Imports System.Data.Entity
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.TestPlan
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Scheduler
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.CustomFunctionTypes
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports PostSharp.Patterns.Diagnostics

Namespace Scheduler
Public Class SchedulerEventAdvancedPlanner
    Inherits BusinessObject
    Implements ISchedulerEventAdvancedPlanner

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(SchedulerEventAdvancedPlanner))

    Private ReadOnly mStartedMessage As String = "Advanced Planner job started"
    Private ReadOnly mEndedMessage As String = "Advanced Planner job ended"
    ''' <summary>
    ''' Name used to resolve the custom function in CallCopyValuesCustomFunction and shown in its
    ''' log and error messages.
    ''' </summary>
    Private ReadOnly aCopyCFName As String = "CopyValuesAfterSchedulerEventSampleCreation"

    ''' <summary>
    ''' Services backing the lazy properties below; each is built on first access with this object's
    ''' Session and then reused.
    ''' </summary>
    Private mSchedulerEvent As SchedulerEvent
    Private mSchTestPlan As SchedulerTestPlan
    Private mAssignTestPlan As TestPlan.TestPlan
    Private mSample As Sample.Sample

    Private ReadOnly Property SchedulerEventService As SchedulerEvent
        Get
            If mSchedulerEvent Is Nothing Then mSchedulerEvent = New SchedulerEvent(Session)
            Return mSchedulerEvent
        End Get
    End Property

    Private ReadOnly Property TestPlanService As TestPlan.TestPlan
        Get
            If mAssignTestPlan Is Nothing Then mAssignTestPlan = New TestPlan.TestPlan(Session)
            Return mAssignTestPlan
        End Get
    End Property

    Private ReadOnly Property SamplePlannerService As Sample.Sample
        Get
            If mSample Is Nothing Then mSample = New Sample.Sample(Session)
            Return mSample
        End Get
    End Property

    Private ReadOnly Property SchedulerEventTestPlanService As SchedulerTestPlan
        Get
            If mSchTestPlan Is Nothing Then mSchTestPlan = New SchedulerTestPlan(Session)
            Return mSchTestPlan
        End Get
    End Property

    Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Each pair is assigned and saved on its own. On failure the context is passed to
    ''' RestoreAllEntities and the error is logged, not rethrown, so the remaining pairs are still
    ''' processed.
    ''' </summary>
    Public Sub AttachTestPlans(aSamplesAndTestPlans As List(Of KeyValuePair(Of Decimal, List(Of ITestPlanItem)))) Implements ISchedulerEventAdvancedPlanner.AttachTestPlans
        For Each lAssignTestPlan In aSamplesAndTestPlans
            Dim lNewSampleId = lAssignTestPlan.Key
            Dim lTestPlan = lAssignTestPlan.Value
            Try
                ' AssignTestPlan takes the object id as a string, so the decimal sample id is
                ' converted.
                TestPlanService.AssignTestPlan(ObjectType.Sample, lNewSampleId.ToString(), lTestPlan)
                Session.Context.SaveChanges()
            Catch ex As Exception
                RestoreAllEntities(Session.Context)
                Log.ErrorFormat("An error occured when attaching test plan to sample '{0}': {1}", lNewSampleId, ex.ToString())
            End Try
        Next
    End Sub

    Public Function PlanAllSchedules(aStartDate As Date, aEndDate As Date, Optional aSchedulerGroup As String = Nothing) As List(Of KeyValuePair(Of Decimal, List(Of ITestPlanItem))) Implements ISchedulerEventAdvancedPlanner.PlanAllSchedules
        ' The start marker is only added to the context here; it is written by whichever
        ' SaveChanges next runs on this context.
        Session.Context.RndvVersionInfo.Add(New RndvVersionInfo With {
            .[DATE] = DateTimeOffset.Now,
            .MESSAGE = mStartedMessage
        })

        Dim lResults As New List(Of KeyValuePair(Of Decimal, List(Of ITestPlanItem)))
        ' Comes back empty when a named group does not exist, and the loop below then does
        ' nothing.
        Dim lActiveSchedulers As List(Of RndvSch) = GetSchedulersToProcess(aSchedulerGroup)

        ' Keeps the given date and time and attaches the server's current UTC offset, so a
        ' midnight input stays midnight in local time.
        Dim lEventStartDate = New DateTimeOffset(aStartDate, DateTimeOffset.Now.Offset) ' all day events has to start at midnight
        Dim lEventEndDate = New DateTimeOffset(aEndDate, DateTimeOffset.Now.Offset) ' all day events has to end at midnight

        For Each lScheduler In lActiveSchedulers
            Dim lAllSchedulerEvents As List(Of RndvSchEv) = SchedulerEventService.GetSchedulerEventsEntities(lScheduler.SCH, lEventStartDate, lEventEndDate)

            ' Get all regular scheduler events which have to be sampled during the given period
            Dim lRegularEventsWithTestPlan = lAllSchedulerEvents.Where(Function(x) x.IS_RECURRING.Value = False AndAlso x.RndvSchEvTestPlan.Any()).ToList()

            ' Get all recurring scheduler events
            Dim lRepeatedEventsWithTestPlan = lAllSchedulerEvents.Where(Function(x) x.IS_RECURRING.Value = True AndAlso x.RndvSchEvTestPlan.Any()).ToList()

            ' Regular events are planned before recurring ones for each scheduler, and both append
            ' to the same lResults.
            PlanRegularEvents(lRegularEventsWithTestPlan, lResults)

            For Each lRepeatedEvent In lRepeatedEventsWithTestPlan
                ' The filter below compares date parts only, inclusive at both ends, so an
                ' occurrence on the end day counts whatever its time.
                Dim lOccurences = SchedulerEventService.GetOccurences(lRepeatedEvent)
                ' Just get those occurences which has their activation in the given period
                lOccurences = lOccurences.Where(Function(x) lEventStartDate.Date <= x.Date AndAlso x.Date <= lEventEndDate.Date)
                PlanRepeatedEvent(lRepeatedEvent, lOccurences, lResults)
            Next
        Next

        Session.Context.RndvVersionInfo.Add(New RndvVersionInfo With {
            .[DATE] = DateTimeOffset.Now,
            .MESSAGE = mEndedMessage
        })
        ' Holds only items whose SaveChanges succeeded; failed events and occurrences were logged
        ' and left out.
        Return lResults
    End Function

    Private Sub PlanRepeatedEvent(aRepeatedEvent As RndvSchEv, aOccurences As IEnumerable(Of Date), aResultsToPlan As List(Of KeyValuePair(Of Decimal, List(Of ITestPlanItem))))
        For Each lOccurence In aOccurences
            Try
                ' The occurrence day is combined with the event's original time of day and offset.
                ' An event starting at 08:30 +02:00 with an occurrence on day D is planned for D
                ' 08:30 +02:00.
                Dim lOccurenceStartDate = New Date(lOccurence.Year, lOccurence.Month, lOccurence.Day, aRepeatedEvent.START_DATE.Hour, aRepeatedEvent.START_DATE.Minute, aRepeatedEvent.START_DATE.Second)
                Dim lOccurenceDate = New DateTimeOffset(lOccurenceStartDate, aRepeatedEvent.START_DATE.Offset)
                ' Date-only value, the same form CreateSchedulerEventSampleAssociation stores in
                ' SAMPLING_DATE, so the duplicate check below can match it.
                Dim lLocalOccurenceDate = New Date(lOccurence.Year, lOccurence.Month, lOccurence.Day)

                ' If there is already a sample created for this event and occurrence, then skip the planning
                ' (We are comparing only the dates, and not the time because we need to check only the day and not the exact time)
                If Session.Context.RndvSchEvSc.Any(Function(x) x.EV = aRepeatedEvent.EV AndAlso x.SAMPLING_DATE.HasValue AndAlso x.SAMPLING_DATE.Value = lLocalOccurenceDate) Then
                    Log.Info("PlanEvent is skipped because it already has a sample created for this date and event.")
                    Continue For
                End If

                ' Do the actual planning. When it is a repeated event, then earliest_sampling_date is considered, but later_sampling_date is ignored
                Dim lResult = PlanEvent(aRepeatedEvent, lOccurenceDate)
                ' Saving per occurrence keeps earlier occurrences if a later one fails. It also
                ' stores the association row, so the check above skips this day on the next run.
                Session.Context.SaveChanges()
                aResultsToPlan.Add(lResult)
            Catch ex As Exception
                RestoreAllEntities(Session.Context)
                Log.ErrorFormat("An error occurred when planning repeated event with ID '{0}' for date '{1}': {2}", aRepeatedEvent.EV, lOccurence, ex.ToString())
            End Try
        Next
    End Sub

    ''' <summary>
    ''' For non-recurring events, any existing association for the event, whatever its date, skips
    ''' it, so such an event gets at most one sample across runs.
    ''' </summary>
    Private Sub PlanRegularEvents(aRegularEventsWithTestPlan As List(Of RndvSchEv), aResults As List(Of KeyValuePair(Of Decimal, List(Of ITestPlanItem))))
        For Each lRegularEvent In aRegularEventsWithTestPlan
            Try
                ' If there is already a sample created for this event, then skip the planning
                If Session.Context.RndvSchEvSc.Any(Function(x) x.EV = lRegularEvent.EV) Then
                    Log.Info("PlanEvent is skipped because it already has a sample created for this event.")
                    Continue For
                End If

                ' Do the actual planning
                Dim lResult = PlanEvent(lRegularEvent, lRegularEvent.START_DATE)
                ' Saved per event so that one failure does not undo events already planned.
                Session.Context.SaveChanges()
                aResults.Add(lResult)
            Catch ex As Exception
                RestoreAllEntities(Session.Context)
                Log.ErrorFormat("An error occurred when planning event with ID '{0}' for date '{1}': {2}", lRegularEvent.EV, lRegularEvent.START_DATE, ex.ToString())
            End Try
        Next
    End Sub

    ' Plan a scheduler event entity from specific reference date
    Private Function PlanEvent(aEvent As RndvSchEv, aReferenceDate As DateTimeOffset) As KeyValuePair(Of Decimal, List(Of ITestPlanItem))
        ' Only the first TPLAN-type link is used. If an event has links but none of that type,
        ' lTestPlan is Nothing and the next line throws, which the caller's Catch logs before it
        ' moves on.
        Dim lTestPlan = aEvent.RndvSchEvTestPlan.FirstOrDefault(Function(x) x.OBJ_TYPE = ObjectType.TPLAN)
        ' The reference date is passed as the planning date. Only the first entry of the returned
        ' list is used afterwards as the new sample.
        Dim lNewSample = SamplePlannerService.PlanSample(lTestPlan.OBJ_ID, -1, aReferenceDate, 1, Nothing)

        ' Create RNDV_SCH_EV_SC association
        CreateSchedulerEventSampleAssociation(aEvent, aReferenceDate, lNewSample)

        ' Calls the CopyValuesAfterSchedulerEventSampleCreation custom function, if exists.
        CallCopyValuesCustomFunction(aEvent, lNewSample)

        ' Get test plan for the newly created sample (return value of this function is used for planning, not the actual sampling)
        Dim lTestPlanItems As New List(Of ITestPlanItem)
        ' The test plan items come from the scheduler event's own assignments, not from the
        ' created sample.
        lTestPlanItems.AddRange(SchedulerEventTestPlanService.GetTestPlanForAssignment(aEvent))

        ' Key= samplesId  Value= test plan of new sample
        Dim lNewSampleId = lNewSample.First().ID
        ' The sample ID is nullable, so .Value throws if the planned sample has no ID.
        Return New KeyValuePair(Of Decimal, List(Of ITestPlanItem))(lNewSampleId.Value, lTestPlanItems)
    End Function

    ''' <summary>
    ''' The row is only added to the context here; the caller's SaveChanges persists it together
    ''' with the sample.
    ''' </summary>
    Private Sub CreateSchedulerEventSampleAssociation(aEvent As RndvSchEv, aReferenceDate As DateTimeOffset, lNewSample As List(Of SampleFullDTO))
        Dim lNewSchEvSc = New RndvSchEvSc
        lNewSchEvSc.EV = aEvent.EV
        lNewSchEvSc.SC = lNewSample.First().ID.Value
        ' The time is dropped so both duplicate checks match on the day alone. Calendar fields are
        ' read from aReferenceDate in its own offset.
        lNewSchEvSc.SAMPLING_DATE = New Date(aReferenceDate.Year, aReferenceDate.Month, aReferenceDate.Day) ' only date part is relevant, not the time
        Session.Context.RndvSchEvSc.AddFast(Session.Context, lNewSchEvSc)
    End Sub

    Private Sub CallCopyValuesCustomFunction(aEvent As RndvSchEv, aNewSample As List(Of SampleFullDTO))
        ' Wraps the first planned sample DTO as an ISample, which is the form the custom function
        ' receives.
        Dim lNewSampleObject = CType(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aNewSample.FirstOrDefault()), ISample)

        Dim lCustomFunction = Session.CustomFunctionResolver.GetCustomFunction(Of ICopyValuesAfterSchedulerEventSampleCreation)(aCopyCFName)

        ' A missing custom function only logs a warning; planning continues without it.
        If lCustomFunction Is Nothing Then
            Log.WarnFormat("'{0}' of type ICopyValuesAfterSchedulerEventSampleCreation custom function was not found therefore its execution was skipped.", aCopyCFName)
            Return
        End If

        Try
            ' The stopwatch scope wraps only the call and is disposed even if the call throws.
            Using lInstrumentationClass = New CustomCodeStopwatchScope(Session, lCustomFunction)
                lCustomFunction.Execute(aEvent.EV, lNewSampleObject)
            End Using
        Catch ex As Exception
            Dim lUserMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!",
                                             aCopyCFName,
                                             GetType(ICopyValuesAfterSchedulerEventSampleCreation).Name)
            Log.Error(lUserMessage, ex)
            ' The thrown BusinessException carries only the translated message, and the original
            ' exception is only logged. PlanEvent's caller catches it and rolls back the item, so
            ' the sample is not saved.
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"),
                                                      aCopyCFName,
                                                      GetType(ICopyValuesAfterSchedulerEventSampleCreation).Name))
        End Try
    End Sub

    ' Returns all active scheduler where this event is an associated event
    Private Function GetSchedulersToProcess(aSchedulerGroup As String) As List(Of RndvSch)
        ' Stays empty if a group name was given but not found.
        Dim lSchedulers As New List(Of RndvSch)
        If Not [String].IsNullOrEmpty(aSchedulerGroup) Then
            ' SingleOrDefault throws if more than one group has this SHORT_DESC.
            Dim lSchedulerGroupOGB = Session.Context.RndvSchGroup.SingleOrDefault(Function(x) x.SHORT_DESC = aSchedulerGroup)

            If lSchedulerGroupOGB IsNot Nothing Then
                lSchedulers = Session.Context.RndvSch.Where(Function(x) x.ACTIVE = NullableBool.True AndAlso x.SCH_GROUP.Value = lSchedulerGroupOGB.SCH_GROUP).ToList()
            Else
                Log.ErrorFormat("The given scheduler group '{0}' does not exists!", aSchedulerGroup)
            End If
        Else
            ' With no group given, only active schedulers that have no group are processed, not
            ' all active schedulers.
            lSchedulers = Session.Context.RndvSch.Where(Function(x) x.ACTIVE = NullableBool.True AndAlso Not x.SCH_GROUP.HasValue).ToList()
        End If
        Return lSchedulers
    End Function

End Class
End Namespace

' Manages the maintenance interventions of equipment versions: it reads them as DTOs, saves edited
' intervention lists, and moves each intervention through the warning levels set here (0 on
' validation, 1 to 3 from usage counts or custom functions, 4 on invalidation, 5 on start).
' Time-based and custom interventions are linked to rows in the timed events table, and the ids of
' those rows are kept in EV_ID, UPFRONT_EV_ID and GRACE_EV_ID on the intervention entity.
' Schedule, ScheduleInterventionTimeOut and DeleteSchedule create, update and clear those rows.
' Validation and invalidation clear the linked sample, re-evaluate the equipment warning level and
' raise an event, and then reschedule or unschedule the intervention. CreateIntervention makes a
' fresh intervention sample when one is due. All reads and writes go through the tracked entity
' context of the shared Session.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Interventions
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Equipment
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.FormulaEvaluator.NCalc
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.Common.Schedulers
Imports RnD.Common.Utilities
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger
Imports RnD.Common.Interfaces
Imports RnD.CustomFunctionTypes
Imports RnD.Common.Attributes.Licenses
Imports RnD.BusinessLayer.EF.TimedEvents
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports System.Data.Entity

Namespace Equipment
Partial Public Class EquipmentInterventions
    Inherits BusinessObject
    Implements IEquipmentInterventions

    ''' <summary>
    ''' Logger shared by all instances. Each lookup failure below is logged in plain text with its
    ''' identifiers before a translated BusinessException is thrown.
    ''' </summary>
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(EquipmentInterventions))

    ''' <summary>
    ''' Backing field for the lazily created Sample helper; it stays Nothing until the Sample
    ''' property is first read.
    ''' </summary>
    Private mSample As RnD.BusinessLayer.EF.Sample.Sample
    ''' <summary>
    ''' Backing field for the TimeZone property, created on first use.
    ''' </summary>
    Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
    ''' <summary>
    ''' Backing field for the Equipment property, created on first use.
    ''' </summary>
    Private mEquipment As Equipment

    ''' <summary>
    ''' Instances are built inside this assembly from an open session, which every query, helper
    ''' object and timed event below shares.
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub


    ''' <summary>
    ''' Builds one header DTO per distinct InterventionId across the whole equipment intervention
    ''' table, not per equipment, and returns them sorted by id.
    ''' </summary>
    Public Function GetAllHeaders() As IEnumerable(Of InterventionDTO) Implements IEquipmentInterventions.GetAllHeaders

        ' Accumulates the headers kept so far; it is searched linearly for each new row.
        Dim headers As List(Of InterventionDTO) = New List(Of InterventionDTO)
        Dim dto As InterventionDTO
        Dim hasBeenAdded As Boolean

        ' Enumerates every intervention row of every equipment and version. Each row is mapped
        ' before the duplicate check, so rows that end up skipped are still mapped.
        For Each lEqInt As RndvEqInt In Session.Context.RndvEqInt
            dto = New InterventionDTO()
            hasBeenAdded = False

            CustomMapper.Map(lEqInt, dto)

            'Check if this intervention has been already added to the list (avoid duplicates)
            For Each lIntervention As InterventionDTO In headers
                ' Duplicates are detected by InterventionId alone, so the same intervention on two
                ' equipments yields one header. For rows (eq 1, A), (eq 2, A), (eq 1, B) the
                ' result is A, taken from whichever row the query yields first, and B.
                If lIntervention.InterventionId = dto.InterventionId Then
                    hasBeenAdded = True
                End If
            Next

            If Not hasBeenAdded Then
                headers.Add(dto)
            End If
        Next

        ' Sorting happens in memory. AsQueryable only wraps the list, so later query operators
        ' applied by callers also run in memory rather than against the database.
        Return headers.OrderBy(Function(x) x.InterventionId).AsQueryable()
    End Function

    ''' <summary>
    ''' Adds an event in the timed events table.
    ''' </summary>
    Public Sub Schedule(ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal, ByVal aInterventionId As [String]) Implements IEquipmentInterventions.Schedule


        ' Both lookups run before any check. The checks below report errors in a fixed order:
        ' missing equipment, then missing intervention, then wrong frequency type.
        Dim lDBEquipment As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, aEquipmentId, aEquipmentVersion)
        Dim lDBEquipmentIntervention As RndvEqInt = Session.Context.RndvEqInt.FindFast(Session.Context, aEquipmentId, aEquipmentVersion, aInterventionId)

        If lDBEquipment Is Nothing Then
            Dim lFormattedString As [String] = [String].Format("Equipment with identifiers <[{0}, {1}]> has not been found in the database.", aEquipmentId, aEquipmentVersion)
            Log.Error(lFormattedString)
            Throw New BusinessException([String].Format(GetTranslatedException("EquipmentNotInDatabase"), aEquipmentId, aEquipmentVersion))
        ElseIf lDBEquipmentIntervention Is Nothing Then
            Dim lFormattedString As [String] = [String].Format("Equipment Intervention with identifiers <[{0}, {1}, {2}]> has not been found in the database.", aEquipmentId, aEquipmentVersion, aInterventionId)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentInterventionNotInDatabase"))
        ElseIf lDBEquipmentIntervention.FREQ_TP <> FrequencyType.TimeBased Then
            Dim lFormattedString As [String] = [String].Format("Equipment Intervention with identifiers <[{0}, {1}, {2}]> is not time based. It cannot be scheduled with a time based scheduler.", aEquipmentId, aEquipmentVersion, aInterventionId)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentInterventionNotTimeBased"))
        End If

        ' The time zone comes from the equipment's localised object record when that record has a
        ' non-empty TIMEZONE, and from the server's local zone otherwise. FindSystemTimeZoneById
        ' throws TimeZoneNotFoundException for an id unknown to the machine.
        Dim lLocalisedObject As RndvLo = Session.Context.RndvLo.FindFast(Session.Context, lDBEquipment.LO)
        Dim lUserTimeZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(If(lLocalisedObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(lLocalisedObject.TIMEZONE), lLocalisedObject.TIMEZONE, TimeZoneInfo.Local.Id))

        Dim lTimeBasedScheduler As New TimeBasedScheduler
        ' The next execution date is derived from the frequency unit and value, counted from
        ' LAST_SCHED in the chosen time zone, with the upfront and grace settings also passed in.
        Dim lExecutionDate As DateTimeOffset = lTimeBasedScheduler.GetNextDate(lDBEquipmentIntervention.FREQ_UNIT, lDBEquipmentIntervention.FREQ_VAL, lDBEquipmentIntervention.LAST_SCHED, lUserTimeZone, lDBEquipmentIntervention.WARN_UPFRONT, lDBEquipmentIntervention.UPFRONT_UNIT, lDBEquipmentIntervention.UPFRONT_VAL, lDBEquipmentIntervention.WARN_GRACE, lDBEquipmentIntervention.GRACE_UNIT, lDBEquipmentIntervention.GRACE_VAL)

        ' LAST_SCHED is overwritten with the new execution date, which becomes the base for the
        ' next scheduling call.
        lDBEquipmentIntervention.LAST_SCHED = lExecutionDate
        lDBEquipmentIntervention.WHAT = What.ScheduledInterventionTimeBasedModified.ToString()

        Dim lUpfrontPeriodStartDate As DateTimeOffset? = Nothing
        Dim lGracePeriodEndDate As DateTimeOffset? = Nothing

        ' The upfront start is computed only when upfront warning is on and UPFRONT_VAL has a
        ' value. A True flag with a null value writes no upfront event.
        If lDBEquipmentIntervention.WARN_UPFRONT() = NullableBool.True AndAlso lDBEquipmentIntervention.UPFRONT_VAL IsNot Nothing Then
            lUpfrontPeriodStartDate = lTimeBasedScheduler.GetNextUpfrontStartDate(lExecutionDate, lDBEquipmentIntervention.UPFRONT_UNIT, lDBEquipmentIntervention.UPFRONT_VAL.Value)
        End If

        ' The grace end likewise needs both the flag and GRACE_VAL. Whether it is present decides
        ' below between a single timed-out event and a grace pair.
        If lDBEquipmentIntervention.WARN_GRACE() = NullableBool.True AndAlso lDBEquipmentIntervention.GRACE_VAL IsNot Nothing Then
            lGracePeriodEndDate = lTimeBasedScheduler.GetNextGraceEndDate(lExecutionDate, lDBEquipmentIntervention.GRACE_UNIT, lDBEquipmentIntervention.GRACE_VAL.Value)
        End If

        '---------------------------------------------------------------------------------------------------------
        '
        'Timed events insert logic
        '
        Dim lTimedEvent As TimedEvent = New TimedEvent(Session)
        ' Holds the sequence returned by each Create call; it is copied into the matching id
        ' column right after every insert.
        Dim lEventSequence As Decimal

        ' This overload only creates events and never updates them, so any ids already stored are
        ' replaced rather than reused; RescheduleIntervention deletes the old events first for
        ' this reason.
        If lUpfrontPeriodStartDate.HasValue Then 'Insert the upfront event
            lEventSequence = lTimedEvent.Create(New TimedEventData() With {
            .ClientId = Session.User.DatabaseUser,
            .CreatedOn = TimeZone.ClientTimeZoneNow(),
            .EventDetails = New List(Of CustomKeyValuePair(Of [String], Object)) From {New CustomKeyValuePair(Of [String], Object)("InterventionId", lDBEquipmentIntervention.INTERVENTION)},
            .EventType = EventType.EquipmentInterventionUpfrontPeriodReachedTimeOut,
            .ExecuteAt = lUpfrontPeriodStartDate.Value,
            .ObjectId = lDBEquipment.EQ,
            .ObjectIds = lDBEquipment.GetPrimaryKey(),
            .ObjectLifeCycle = lDBEquipment.LC,
            .ObjectLifeCycleVersion = lDBEquipment.LC_VERSION,
            .ObjectStatus = lDBEquipment.SS,
            .ObjectType = ObjectType.EquipmentIntervention,
            .UserId = Session.User.UserId
                }, True)

            ' UPFRONT_EV_ID now refers to the event that fires when the upfront window opens.
            lDBEquipmentIntervention.UPFRONT_EV_ID = lEventSequence
        End If

        ' With a grace end, two events are written: grace-period-reached at the execution date,
        ' stored in GRACE_EV_ID, and timed-out at the grace end, stored in EV_ID. Without a grace
        ' end, a single timed-out event at the execution date goes to EV_ID.
        If lGracePeriodEndDate.HasValue Then 'Insert the grace period event
            lEventSequence = lTimedEvent.Create(New TimedEventData() With {
            .ClientId = Session.User.DatabaseUser,
            .CreatedOn = TimeZone.ClientTimeZoneNow(),
            .EventDetails = New List(Of CustomKeyValuePair(Of [String], Object)) From {New CustomKeyValuePair(Of [String], Object)("InterventionId", lDBEquipmentIntervention.INTERVENTION)},
            .EventType = EventType.EquipmentInterventionGracePeriodReachedTimeOut,
            .ExecuteAt = lExecutionDate,
            .ObjectId = lDBEquipment.EQ,
            .ObjectIds = lDBEquipment.GetPrimaryKey(),
            .ObjectLifeCycle = lDBEquipment.LC,
            .ObjectLifeCycleVersion = lDBEquipment.LC_VERSION,
            .ObjectStatus = lDBEquipment.SS,
            .ObjectType = ObjectType.EquipmentIntervention,
            .UserId = Session.User.UserId
                }, True)

            lDBEquipmentIntervention.GRACE_EV_ID = lEventSequence
            ' Example: an execution date on day 10 and a grace end that GetNextGraceEndDate places
            ' on day 13 give a grace-reached event on day 10 and a timed-out event on day 13.
            lEventSequence = lTimedEvent.Create(New TimedEventData() With {
            .ClientId = Session.User.DatabaseUser,
            .CreatedOn = TimeZone.ClientTimeZoneNow(),
            .EventDetails = New List(Of CustomKeyValuePair(Of [String], Object)) From {New CustomKeyValuePair(Of [String], Object)("InterventionId", lDBEquipmentIntervention.INTERVENTION)},
            .EventType = EventType.EquipmentInterventionTimedOut,
            .ExecuteAt = lGracePeriodEndDate.Value,
            .ObjectId = lDBEquipment.EQ,
            .ObjectIds = lDBEquipment.GetPrimaryKey(),
            .ObjectLifeCycle = lDBEquipment.LC,
            .ObjectLifeCycleVersion = lDBEquipment.LC_VERSION,
            .ObjectStatus = lDBEquipment.SS,
            .ObjectType = ObjectType.EquipmentIntervention,
            .UserId = Session.User.UserId
                }, True)

            ' Whichever branch runs, EV_ID ends up holding the final timed-out event.
            lDBEquipmentIntervention.EV_ID = lEventSequence
        Else 'Insert the frequency reached event
            lEventSequence = lTimedEvent.Create(New TimedEventData() With {
                .ClientId = Session.User.DatabaseUser,
                .CreatedOn = TimeZone.ClientTimeZoneNow(),
                .EventDetails = New List(Of CustomKeyValuePair(Of [String], Object)) From {New CustomKeyValuePair(Of [String], Object)("InterventionId", lDBEquipmentIntervention.INTERVENTION)},
                .EventType = EventType.EquipmentInterventionTimedOut,
                .ExecuteAt = lExecutionDate,
                .ObjectId = lDBEquipment.EQ,
                .ObjectIds = lDBEquipment.GetPrimaryKey(),
                .ObjectLifeCycle = lDBEquipment.LC,
                .ObjectLifeCycleVersion = lDBEquipment.LC_VERSION,
                .ObjectStatus = lDBEquipment.SS,
                .ObjectType = ObjectType.EquipmentIntervention,
                .UserId = Session.User.UserId
                    }, True)

            lDBEquipmentIntervention.EV_ID = lEventSequence
        End If
    End Sub

    ''' <summary>
    ''' Add an event in the timed events table.
    ''' </summary>
    Public Sub Schedule(ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal, ByVal aInterventionId As [String], ByVal aExecutionDate As DateTimeOffset, ByVal aUpfrontPeriodStartDate As DateTimeOffset?, ByVal aGracePeriodEndDate As DateTimeOffset?) Implements IEquipmentInterventions.Schedule


        ' Custom-frequency counterpart of Schedule: the caller supplies the execution date and the
        ' optional upfront start and grace end instead of having them computed. Existing event
        ' rows are updated in place when their ids are set; otherwise new rows are created.
        Dim lDBEquipment As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, aEquipmentId, aEquipmentVersion)
        Dim lDBEquipmentIntervention As RndvEqInt = Session.Context.RndvEqInt.FindFast(Session.Context, aEquipmentId, aEquipmentVersion, aInterventionId)

        If lDBEquipment Is Nothing Then
            Dim lFormattedString As [String] = [String].Format("Equipment with identifiers <[{0}, {1}]> has not been found in the database.", aEquipmentId, aEquipmentVersion)
            Log.Error(lFormattedString)
            Throw New BusinessException([String].Format(GetTranslatedException("EquipmentNotInDatabase"), aEquipmentId, aEquipmentVersion))
        ElseIf lDBEquipmentIntervention Is Nothing Then
            Dim lFormattedString As [String] = [String].Format("Equipment Intervention with identifiers <[{0}, {1}, {2}]> has not been found in the database.", aEquipmentId, aEquipmentVersion, aInterventionId)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentInterventionNotInDatabase"))
        ElseIf lDBEquipmentIntervention.FREQ_TP <> FrequencyType.Custom Then
            Dim lFormattedString As [String] = [String].Format("Equipment Intervention with identifiers <[{0}, {1}, {2}]> is not custom. It cannot be scheduled with a custom scheduler.", aEquipmentId, aEquipmentVersion, aInterventionId)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentInterventionNotCustom"))
        End If

        Dim lLocalisedObject As RndvLo = Session.Context.RndvLo.FindFast(Session.Context, lDBEquipment.LO)
        ' Uses the same time zone rule as the time-based overload: the localised object's TIMEZONE
        ' if it is set, the server's local zone otherwise.
        Dim lUserTimeZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(If(lLocalisedObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(lLocalisedObject.TIMEZONE), lLocalisedObject.TIMEZONE, TimeZoneInfo.Local.Id))

        ' This will not alter on time based schedulers as they are already in UTC
        Dim lExecutionDateSeenInLocalTime As DateTimeOffset = TimeZoneInfo.ConvertTime(aExecutionDate, lUserTimeZone)

        ' DateTimeOffset comparison is by instant, so a value that only changed its offset during
        ' conversion is not treated as a change. A null LAST_SCHED is never filled here; the date
        ' is recorded only when one already exists and differs.
        If lDBEquipmentIntervention.LAST_SCHED IsNot Nothing AndAlso lDBEquipmentIntervention.LAST_SCHED <> lExecutionDateSeenInLocalTime Then 'The date has been changed.

            lDBEquipmentIntervention.LAST_SCHED = lExecutionDateSeenInLocalTime
            lDBEquipmentIntervention.WHAT = What.ScheduledInterventionTimeBasedModified.ToString()
        End If

        '---------------------------------------------------------------------------------------------------------
        '
        'Timed events insert logic
        '
        Dim lTimedEvent As TimedEvent = New TimedEvent(Session)

        ' Each of the three events follows the same rule. When its stored id is positive, the
        ' existing row is updated by setting EvSeq to that id. When the id is null or zero, a new
        ' row is created and its sequence is stored.
        If aUpfrontPeriodStartDate.HasValue Then
            'Convert the warning upfront start to user localised time so that the timed events table is populated accordingly
            Dim lUpfrontPeriodStartDateSeenInLocalTime As DateTimeOffset = TimeZoneInfo.ConvertTime(aUpfrontPeriodStartDate.Value, lUserTimeZone)

            Dim lTimedEventData As TimedEventData = New TimedEventData() With {
                                                    .ClientId = Session.User.DatabaseUser,
                                                    .CreatedOn = TimeZone.ClientTimeZoneNow(),
                                                    .EventDetails = New List(Of CustomKeyValuePair(Of [String], Object)) From
                                                    {
                                                        New CustomKeyValuePair(Of [String], Object)("InterventionId", lDBEquipmentIntervention.INTERVENTION)
                                                    },
                                                    .EventType = EventType.EquipmentInterventionUpfrontPeriodReachedTimeOut,
                                                    .ExecuteAt = lUpfrontPeriodStartDateSeenInLocalTime,
                                                    .ObjectId = lDBEquipment.EQ,
                                                    .ObjectIds = lDBEquipment.GetPrimaryKey(),
                                                    .ObjectLifeCycle = lDBEquipment.LC,
                                                    .ObjectLifeCycleVersion = lDBEquipment.LC_VERSION,
                                                    .ObjectStatus = lDBEquipment.SS,
                                                    .ObjectType = ObjectType.EquipmentIntervention,
                                                    .UserId = Session.User.UserId
                                                            }

            ' Update or create the new upfront event in the timed events table
            If lDBEquipmentIntervention.UPFRONT_EV_ID IsNot Nothing AndAlso lDBEquipmentIntervention.UPFRONT_EV_ID > 0 Then
                ' The existing row is reused, so UPFRONT_EV_ID keeps its value.
                lTimedEventData.EvSeq = lDBEquipmentIntervention.UPFRONT_EV_ID
                lTimedEvent.Update(lTimedEventData)
            Else
                ' For a new row, the returned sequence becomes the stored id.
                lDBEquipmentIntervention.UPFRONT_EV_ID = lTimedEvent.Create(lTimedEventData, True)
            End If
        End If

        ' With a grace end, the grace-reached event fires at the execution date and the timed-out
        ' event fires at the grace end. Without one, the timed-out event fires at the execution
        ' date.
        If aGracePeriodEndDate.HasValue Then
            'Convert the warning grace end to user localised time so that the timed events table is populated accordingly
            Dim lGracePeriodEndDateSeenInLocalTime As DateTimeOffset = TimeZoneInfo.ConvertTime(aGracePeriodEndDate.Value, lUserTimeZone)

            Dim lTimedEventDataForGrace As TimedEventData = New TimedEventData() With {
                                                            .ClientId = Session.User.DatabaseUser,
                                                            .CreatedOn = TimeZone.ClientTimeZoneNow(),
                                                            .EventDetails = New List(Of CustomKeyValuePair(Of [String], Object)) From
                                                            {
                                                                New CustomKeyValuePair(Of [String], Object)("InterventionId", lDBEquipmentIntervention.INTERVENTION)
                                                            },
                                                            .EventType = EventType.EquipmentInterventionGracePeriodReachedTimeOut,
                                                            .ExecuteAt = lExecutionDateSeenInLocalTime,
                                                            .ObjectId = lDBEquipment.EQ,
                                                            .ObjectIds = lDBEquipment.GetPrimaryKey(),
                                                            .ObjectLifeCycle = lDBEquipment.LC,
                                                            .ObjectLifeCycleVersion = lDBEquipment.LC_VERSION,
                                                            .ObjectStatus = lDBEquipment.SS,
                                                            .ObjectType = ObjectType.EquipmentIntervention,
                                                            .UserId = Session.User.UserId
                                                                }

            ' Update or create the new grace event in the timed events table
            If lDBEquipmentIntervention.GRACE_EV_ID IsNot Nothing AndAlso lDBEquipmentIntervention.GRACE_EV_ID > 0 Then
                ' The grace-reached row is updated in place when GRACE_EV_ID is already positive.
                lTimedEventDataForGrace.EvSeq = lDBEquipmentIntervention.GRACE_EV_ID
                lTimedEvent.Update(lTimedEventDataForGrace)
            Else
                lDBEquipmentIntervention.GRACE_EV_ID = lTimedEvent.Create(lTimedEventDataForGrace, True)
            End If

            ' When a grace end is given, the timed-out event's ExecuteAt is the grace end rather
            ' than the execution date.
            Dim lTimedEventData As TimedEventData = New TimedEventData() With {
                                                    .ClientId = Session.User.DatabaseUser,
                                                    .CreatedOn = TimeZone.ClientTimeZoneNow(),
                                                    .EventDetails = New List(Of CustomKeyValuePair(Of [String], Object)) From
                                                    {
                                                        New CustomKeyValuePair(Of [String], Object)("InterventionId", lDBEquipmentIntervention.INTERVENTION)
                                                    },
                                                    .EventType = EventType.EquipmentInterventionTimedOut,
                                                    .ExecuteAt = lGracePeriodEndDateSeenInLocalTime,
                                                    .ObjectId = lDBEquipment.EQ,
                                                    .ObjectIds = lDBEquipment.GetPrimaryKey(),
                                                    .ObjectLifeCycle = lDBEquipment.LC,
                                                    .ObjectLifeCycleVersion = lDBEquipment.LC_VERSION,
                                                    .ObjectStatus = lDBEquipment.SS,
                                                    .ObjectType = ObjectType.EquipmentIntervention,
                                                    .UserId = Session.User.UserId
                                                            }

            ' Update or create the new timed events table
            If lDBEquipmentIntervention.EV_ID IsNot Nothing AndAlso lDBEquipmentIntervention.EV_ID > 0 Then
                lTimedEventData.EvSeq = lDBEquipmentIntervention.EV_ID
                lTimedEvent.Update(lTimedEventData)
            Else
                lDBEquipmentIntervention.EV_ID = lTimedEvent.Create(lTimedEventData, True)
            End If
        Else
            ' Without a grace end, the timed-out event stays at the execution date. GRACE_EV_ID is
            ' neither read nor changed in this branch.
            Dim lTimedEventData As TimedEventData = New TimedEventData() With {
                                                    .ClientId = Session.User.DatabaseUser,
                                                    .CreatedOn = TimeZone.ClientTimeZoneNow(),
                                                    .EventDetails = New List(Of CustomKeyValuePair(Of [String], Object)) From
                                                    {
                                                        New CustomKeyValuePair(Of [String], Object)("InterventionId", lDBEquipmentIntervention.INTERVENTION)
                                                    },
                                                    .EventType = EventType.EquipmentInterventionTimedOut,
                                                    .ExecuteAt = lExecutionDateSeenInLocalTime,
                                                    .ObjectId = lDBEquipment.EQ,
                                                    .ObjectIds = lDBEquipment.GetPrimaryKey(),
                                                    .ObjectLifeCycle = lDBEquipment.LC,
                                                    .ObjectLifeCycleVersion = lDBEquipment.LC_VERSION,
                                                    .ObjectStatus = lDBEquipment.SS,
                                                    .ObjectType = ObjectType.EquipmentIntervention,
                                                    .UserId = Session.User.UserId
                                                            }

            ' Update or create the new frequency reached event in the timed events table
            If lDBEquipmentIntervention.EV_ID IsNot Nothing AndAlso lDBEquipmentIntervention.EV_ID > 0 Then
                lTimedEventData.EvSeq = lDBEquipmentIntervention.EV_ID
                lTimedEvent.Update(lTimedEventData)
            Else
                lDBEquipmentIntervention.EV_ID = lTimedEvent.Create(lTimedEventData, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Schedule Intervention Time Out
    ''' </summary>
    ''' <remarks>This method is responsible with setting an event in the timed events table for the time out of an intervention. An intervention can enter 
    ''' time out: 1) Now, 2) after the upfront period passes, 3) after the grace period passes. The first two cases
    ''' it will put on the ExecuteAt column the intervention execute information from the equipment intervention table.
    ''' In the third case, the ExecuteAt column of timed events table will be populated with the grace period end date.
    ''' </remarks>
    Public Sub ScheduleInterventionTimeOut(ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal, ByVal aInterventionId As [String]) Implements IEquipmentInterventions.ScheduleInterventionTimeOut
        ' Performs the same lookups and time-based check as Schedule. GetNextTimeOutDate takes no
        ' upfront settings, so this method never writes an upfront event.
        Dim lDbEquipment As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, aEquipmentId, aEquipmentVersion)
        Dim lDbEquipmentIntervention As RndvEqInt = Session.Context.RndvEqInt.FindFast(Session.Context, aEquipmentId, aEquipmentVersion, aInterventionId)

        If lDbEquipment Is Nothing Then
            Dim lFormattedString As [String] = [String].Format("Equipment with identifiers <[{0}, {1}]> has not been found in the database.", aEquipmentId, aEquipmentVersion)
            Log.Error(lFormattedString)
            Throw New BusinessException([String].Format(GetTranslatedException("EquipmentNotInDatabase"), aEquipmentId, aEquipmentVersion))
        ElseIf lDbEquipmentIntervention Is Nothing Then
            Dim lFormattedString As [String] = [String].Format("Equipment Intervention with identifiers <[{0}, {1}, {2}]> has not been found in the database.", aEquipmentId, aEquipmentVersion, aInterventionId)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentInterventionNotInDatabase"))
        ElseIf lDbEquipmentIntervention.FREQ_TP <> FrequencyType.TimeBased Then
            Dim lFormattedString As [String] = [String].Format("Equipment Intervention with identifiers <[{0}, {1}, {2}]> is not time based. It cannot be scheduled with a time based scheduler.", aEquipmentId, aEquipmentVersion, aInterventionId)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentInterventionNotTimeBased"))
        End If

        Dim lLocalisedObject As RndvLo = Session.Context.RndvLo.FindFast(Session.Context, lDbEquipment.LO)
        Dim lUserTimeZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(If(lLocalisedObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(lLocalisedObject.TIMEZONE), lLocalisedObject.TIMEZONE, TimeZoneInfo.Local.Id))

        Dim lTimeBasedScheduler As New TimeBasedScheduler
        ' The next time-out date is computed from the frequency, LAST_SCHED, the time zone and the
        ' grace settings, and is then stored as the new LAST_SCHED.
        Dim lExecutionDate As DateTimeOffset = lTimeBasedScheduler.GetNextTimeOutDate(lDbEquipmentIntervention.FREQ_UNIT, lDbEquipmentIntervention.FREQ_VAL, lDbEquipmentIntervention.LAST_SCHED, lUserTimeZone, lDbEquipmentIntervention.WARN_GRACE, lDbEquipmentIntervention.GRACE_UNIT, lDbEquipmentIntervention.GRACE_VAL)
        lDbEquipmentIntervention.LAST_SCHED = lExecutionDate
        lDbEquipmentIntervention.WHAT = What.ScheduledInterventionTimeBasedModified.ToString()

        '---------------------------------------------------------------------------------------------------------
        '
        'Timed events insert logic
        '
        Dim lTimedEvent As TimedEvent = New TimedEvent(Session)

        ' Grace period pass, so the intervention will be in overdue state. This is the shift event handled by the scheduler
        If lDbEquipmentIntervention.WARN_GRACE() = NullableBool.True AndAlso lDbEquipmentIntervention.GRACE_VAL IsNot Nothing Then
            ' With grace enabled, only one event is written here: the timed-out event at the grace
            ' end. Unlike Schedule, no grace-reached event is created and GRACE_EV_ID is not set.
            Dim lGracePeriodEndDate As DateTimeOffset = lTimeBasedScheduler.GetNextGraceEndDate(lExecutionDate, lDbEquipmentIntervention.GRACE_UNIT, lDbEquipmentIntervention.GRACE_VAL.Value)

            Dim lNewEventSequence As Decimal = lTimedEvent.Create(New TimedEventData() With {
                .ClientId = Session.User.DatabaseUser,
                .CreatedOn = TimeZone.ClientTimeZoneNow(),
                .EventDetails = New List(Of CustomKeyValuePair(Of [String], Object)) From {New CustomKeyValuePair(Of [String], Object)("InterventionId", lDbEquipmentIntervention.INTERVENTION)},
                .EventType = EventType.EquipmentInterventionTimedOut,
                .ExecuteAt = lGracePeriodEndDate,
                .ObjectId = lDbEquipment.EQ,
                .ObjectIds = lDbEquipment.GetPrimaryKey(),
                .ObjectLifeCycle = lDbEquipment.LC,
                .ObjectLifeCycleVersion = lDbEquipment.LC_VERSION,
                .ObjectStatus = lDbEquipment.SS,
                .ObjectType = ObjectType.EquipmentIntervention,
                .UserId = Session.User.UserId
            }, True)

            ' Both branches create a new row and overwrite EV_ID; UPFRONT_EV_ID and GRACE_EV_ID
            ' keep whatever they held.
            lDbEquipmentIntervention.EV_ID = lNewEventSequence
        Else 'Insert the frequency reached event
            Dim lNewEventSequence As Decimal = lTimedEvent.Create(New TimedEventData() With {
                .ClientId = Session.User.DatabaseUser,
                .CreatedOn = TimeZone.ClientTimeZoneNow(),
                .EventDetails = New List(Of CustomKeyValuePair(Of [String], Object)) From {New CustomKeyValuePair(Of [String], Object)("InterventionId", lDbEquipmentIntervention.INTERVENTION)},
                .EventType = EventType.EquipmentInterventionTimedOut,
                .ExecuteAt = lExecutionDate,
                .ObjectId = lDbEquipment.EQ,
                .ObjectIds = lDbEquipment.GetPrimaryKey(),
                .ObjectLifeCycle = lDbEquipment.LC,
                .ObjectLifeCycleVersion = lDbEquipment.LC_VERSION,
                .ObjectStatus = lDbEquipment.SS,
                .ObjectType = ObjectType.EquipmentIntervention,
                .UserId = Session.User.UserId
            }, True)

            lDbEquipmentIntervention.EV_ID = lNewEventSequence
        End If
    End Sub

    ''' <summary>
    ''' Delete Schedule
    ''' </summary>
    ''' <remarks>This method is responsible with deleting events which are already set in the timed events table for the intervention.
    ''' </remarks>
    Public Sub DeleteSchedule(ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal, ByVal aInterventionId As [String]) Implements IEquipmentInterventions.DeleteSchedule
        ' Unscheduling is allowed for time-based and custom interventions; other frequency types
        ' are rejected before any event is touched.
        Dim lDBEquipment As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, aEquipmentId, aEquipmentVersion)
        Dim lDBEquipmentIntervention As RndvEqInt = Session.Context.RndvEqInt.FindFast(Session.Context, aEquipmentId, aEquipmentVersion, aInterventionId)

        If lDBEquipment Is Nothing Then
            Dim lFormattedString As [String] = [String].Format("Equipment with identifiers <[{0}, {1}]> has not been found in the database.", aEquipmentId, aEquipmentVersion)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentNotInDatabase"))
        ElseIf lDBEquipmentIntervention Is Nothing Then
            Dim lFormattedString As [String] = [String].Format("Equipment Intervention with identifiers <[{0}, {1}, {2}]> has not been found in the database.", aEquipmentId, aEquipmentVersion, aInterventionId)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentInterventionNotInDatabase"))
        ElseIf lDBEquipmentIntervention.FREQ_TP <> FrequencyType.TimeBased AndAlso lDBEquipmentIntervention.FREQ_TP <> FrequencyType.Custom Then
            Dim lFormattedString As [String] = [String].Format("Equipment Intervention with identifiers <[{0}, {1}, {2}]> is not time based or custom. Schedule cannot be deleted.", aEquipmentId, aEquipmentVersion, aInterventionId)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentInterventionNotTimeBasedOrCustomScheduleDelete"))
        End If

        ' Each of the three ids is handled independently. A positive id deletes its timed event
        ' row and the column is set to Nothing, so IsInterventionScheduled returns False
        ' afterwards. A null or zero id is skipped.
        Dim lTimedEvent As TimedEvent = New TimedEvent(Session)

        'Delete upfront event from timed events table which is already set
        If lDBEquipmentIntervention.UPFRONT_EV_ID IsNot Nothing AndAlso lDBEquipmentIntervention.UPFRONT_EV_ID > 0 Then
            lTimedEvent.Delete(lDBEquipmentIntervention.UPFRONT_EV_ID.Value)
            lDBEquipmentIntervention.UPFRONT_EV_ID = Nothing
        End If

        'Delete grace event from timed events table which is already set
        If lDBEquipmentIntervention.GRACE_EV_ID IsNot Nothing AndAlso lDBEquipmentIntervention.GRACE_EV_ID > 0 Then
            lTimedEvent.Delete(lDBEquipmentIntervention.GRACE_EV_ID.Value)
            lDBEquipmentIntervention.GRACE_EV_ID = Nothing
        End If

        'Delete frequency reached event from timed events table which is already set
        If lDBEquipmentIntervention.EV_ID IsNot Nothing AndAlso lDBEquipmentIntervention.EV_ID > 0 Then
            lTimedEvent.Delete(lDBEquipmentIntervention.EV_ID.Value)
            lDBEquipmentIntervention.EV_ID = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Determine if an intervention is or not scheduled
    ''' </summary>
    ''' <remarks>This method is responsible with checking if the intervention is scheduled.
    ''' An intervention is considered scheduled if the field "EV_ID" or "Grace_EV_ID" or "Upfront_EV_ID"
    ''' are populated in the rndv_EQ_INT table.
    ''' </remarks>
    Public Function IsInterventionScheduled(ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal, ByVal aInterventionId As [String]) As Boolean Implements IEquipmentInterventions.IsInterventionScheduled
        ' Unlike the scheduling methods, this check ignores the frequency type; it only needs both
        ' rows to exist.
        Dim lDBEquipment As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, aEquipmentId, aEquipmentVersion)
        Dim lDBEquipmentIntervention As RndvEqInt = Session.Context.RndvEqInt.FindFast(Session.Context, aEquipmentId, aEquipmentVersion, aInterventionId)

        If lDBEquipment Is Nothing Then
            Dim lFormattedString As [String] = [String].Format("Equipment with identifiers <[{0}, {1}]> has not been found in the database.", aEquipmentId, aEquipmentVersion)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentNotInDatabase"))
        ElseIf lDBEquipmentIntervention Is Nothing Then
            Dim lFormattedString As [String] = [String].Format("Equipment Intervention with identifiers <[{0}, {1}, {2}]> has not been found in the database.", aEquipmentId, aEquipmentVersion, aInterventionId)
            Log.Error(lFormattedString)
            Throw New BusinessException(GetTranslatedException("EquipmentInterventionNotInDatabase"))
        End If

        ' An id counts as set only when it is non-null and positive. Example: EV_ID null,
        ' UPFRONT_EV_ID 0 and GRACE_EV_ID 17 give False, False and True, so the method returns
        ' True.
        Dim lIsFrequencyReached As Boolean = If(lDBEquipmentIntervention.EV_ID IsNot Nothing AndAlso lDBEquipmentIntervention.EV_ID > 0, True, False)
        Dim lIsUpfrontReached As Boolean = If(lDBEquipmentIntervention.UPFRONT_EV_ID IsNot Nothing AndAlso lDBEquipmentIntervention.UPFRONT_EV_ID > 0, True, False)
        Dim lIsGraceReached As Boolean = If(lDBEquipmentIntervention.GRACE_EV_ID IsNot Nothing AndAlso lDBEquipmentIntervention.GRACE_EV_ID > 0, True, False)

        Return If(lIsFrequencyReached OrElse lIsUpfrontReached OrElse lIsGraceReached, True, False)
    End Function

    Public Sub UpdateIntervention(aNewIntervention As InterventionDTO) Implements IEquipmentInterventions.UpdateIntervention
        Dim lOldIntervention As InterventionDTO
        Dim lItem As RndvEqInt

        lOldIntervention = New InterventionDTO
        ' The old state is read from the database row before any change. The private
        ' UpdateIntervention then compares the new DTO with it and writes only what differs.
        lItem = Session.Context.RndvEqInt.FindFast(Session.Context, aNewIntervention.EquipmentId, aNewIntervention.Version, aNewIntervention.InterventionId)

        CustomMapper.Map(lItem, lOldIntervention) ' Read what is in the database as it is before the update operation
        UpdateIntervention(aNewIntervention, lOldIntervention, lItem)
    End Sub

    Public Sub UpdateInterventions(ByVal aNewInterventions As IEnumerable(Of InterventionDTO), ByVal aOldInterventions As IEnumerable(Of InterventionDTO)) Implements IEquipmentInterventions.UpdateInterventions
        Dim lItem As RndvEqInt

        For Each lNewIntervention In aNewInterventions
            ' Each new DTO is paired with its old counterpart by EquipmentId, InterventionId and
            ' Version. When no old DTO matches, the private UpdateIntervention falls back to the
            ' state of the database row.
            Dim lOldIntervention = aOldInterventions.FirstOrDefault(Function(aOldIntervention) aOldIntervention.EquipmentId.Equals(lNewIntervention.EquipmentId) AndAlso aOldIntervention.InterventionId.Equals(lNewIntervention.InterventionId) AndAlso aOldIntervention.Version.Equals(lNewIntervention.Version))
            ' The entity is looked up by the new DTO's keys and is passed on as the target of the
            ' update.
            lItem = Session.Context.RndvEqInt.FindFast(Session.Context, lNewIntervention.EquipmentId, lNewIntervention.Version, lNewIntervention.InterventionId)
            UpdateIntervention(lNewIntervention, lOldIntervention, lItem)
        Next
    End Sub

    ''' <summary>
    ''' Validate Intervention
    ''' </summary>
    ''' <remarks>This method is responsible with setting the warning level to "0" which implies the validation
    ''' of intervention.
    ''' </remarks>
    Public Sub ValidateIntervention(ByVal aInterventionDto As InterventionDTO) Implements IEquipmentInterventions.ValidateIntervention
        'Get the intervention in context
        Dim lInterventionFromDb As RndvEqInt = Session.Context.RndvEqInt.FindFast(Session.Context, aInterventionDto.EquipmentId, aInterventionDto.Version, aInterventionDto.InterventionId)

        ' A missing row fails the call before any state is changed.
        If lInterventionFromDb Is Nothing Then
            Throw New BusinessException(GetTranslatedException("InterventionNotFound"))
        End If

        'Set warning level "0" which implies the validation of Intervention.
        lInterventionFromDb.WARN_LEVEL = 0

        'Reset last count.
        lInterventionFromDb.LAST_CNT = 0

        ' By the time Validation runs, WARN_LEVEL and LAST_CNT are already reset on the tracked
        ' entity. Validation then clears the sample link fields, re-evaluates the equipment
        ' warning level and raises the validated event.
        Validation(aInterventionDto, lInterventionFromDb)

        'Reschedule intervention if it was scheduled.
        RescheduleIntervention(lInterventionFromDb)

        ' WHAT is set last because Schedule and other steps above also write WHAT, and this
        ' assignment overrides them. The modified variant is chosen when rescheduling left a
        ' LAST_SCHED that differs from the DTO's LastScheduled, or when the DTO has none. Example:
        ' DTO day 1 and entity moved to day 31 gives ModifiedAndValidated; an entity with no
        ' LAST_SCHED gives Validated.
        If lInterventionFromDb.LAST_SCHED IsNot Nothing AndAlso Not (aInterventionDto.LastScheduled IsNot Nothing AndAlso lInterventionFromDb.LAST_SCHED.Value = aInterventionDto.LastScheduled.Value) Then
            lInterventionFromDb.WHAT = What.EquipmentInterventionPeriodicTestingModifiedAndValidated.ToString()
        Else
            lInterventionFromDb.WHAT = What.EquipmentInterventionPeriodicTestingValidated.ToString()
        End If
    End Sub


    ''' <summary>
    ''' Invalidate Intervention
    ''' </summary>
    ''' <remarks>This method is responsible with setting the warning level to "4" which implies the invalidation
    ''' of intervention. The intervention is deleted and created again with initial data.
    ''' </remarks>
    Public Sub InvalidateIntervention(ByVal aInterventionDto As InterventionDTO) Implements IEquipmentInterventions.InvalidateIntervention
        'Get the intervention in context
        Dim lInterventionFromDb As RndvEqInt = Session.Context.RndvEqInt.FindFast(Session.Context, aInterventionDto.EquipmentId, aInterventionDto.Version, aInterventionDto.InterventionId)

        If lInterventionFromDb Is Nothing Then
            Throw New BusinessException(GetTranslatedException("InterventionNotFound"))
        End If

        ' Level 4 is written on the tracked entity before Invalidation runs, and the later mapping
        ' back into the DTO carries it along.
        lInterventionFromDb.WARN_LEVEL = 4

        ' Invalidation clears the sample link fields, re-evaluates the equipment warning level and
        ' raises the invalidated event.
        Invalidation(aInterventionDto, lInterventionFromDb)

        ' Any timed events are removed and not recreated; this path does not reschedule.
        DeleteScheduledIntervention(lInterventionFromDb)

        ' The DTO is refreshed from the entity so that it carries WARN_LEVEL 4 and the cleared
        ' sample fields. With Sample now Nothing, CreateIntervention creates a new sample whenever
        ' a sample type is set.
        CustomMapper.Map(lInterventionFromDb, aInterventionDto)

        CreateIntervention(aInterventionDto)

        ' The modified variant needs both ST on the entity and a Sample on the DTO. The DTO's
        ' Sample is set only when CreateIntervention created a new sample.
        If lInterventionFromDb.ST IsNot Nothing AndAlso aInterventionDto.Sample IsNot Nothing Then
            lInterventionFromDb.WHAT = What.EquipmentInterventionPeriodicTestingModifiedAndInvalidated.ToString()
        Else
            lInterventionFromDb.WHAT = What.EquipmentInterventionPeriodicTestingInvalidated.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Gets the units for a given custom function by name
    ''' </summary>
    ''' <param name="aCustomFunctionName">Custom function name for which the warning units needs to be fetched</param>
    Public Function GetCustomFunctionUnits(ByVal aCustomFunctionName As [String]) As CustomFunctionUnitsDTO Implements IEquipmentInterventions.GetCustomFunctionUnits
        ' Resolves the named custom function that implements ICustomInterventionFrequency. An
        ' unknown name raises a BusinessException that carries the name.
        Dim lCustomFunction As ICustomInterventionFrequency = CustomFunctionResolver.GetCustomFunction(Of ICustomInterventionFrequency)(aCustomFunctionName)

        If lCustomFunction Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionName))
        End If

        ' The units come from the custom function itself, not from any stored intervention.
        Return lCustomFunction.GetCustomInterventionFunctionUnits()
    End Function

#Region "Internal Methods"

    ''' <summary>
    ''' Retrieves all the interventions for an equipment
    ''' </summary>
    Friend Function GetHeaders(ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal) As IEnumerable(Of InterventionDTO) Implements IEquipmentInterventions.GetHeaders
        ' Get interventions and assign them to the intervention list property
        Dim lInterventions As List(Of InterventionDTO) = (From aEqInt In Session.Context.RndvEqInt
                                                         Where aEqInt.EQ = aEquipmentId AndAlso aEqInt.VERSION = aEquipmentVersion
                                                        ).Select(CustomMapper.RndvEqInt_DtoCompiled).AsEnumerable().OrderBy(Function(x) x.Sequence).ToList()

        'For each intervention populate the LocalizableProperties and their Translations in the current language and assign them to the Intervention
        For Each lInterventionDto In lInterventions
            ' The query above filters by EQ and VERSION in the database, projects with the
            ' compiled mapping, and orders by Sequence in memory after AsEnumerable. Here each DTO
            ' is then given its localizable property list and its translations in the current
            ' language.
            lInterventionDto.LocalizableProperties = MultiLanguage.GetProperties(lInterventionDto)
            lInterventionDto.Translations = MultiLanguage.GetTranslations(lInterventionDto)
        Next

        ' An equipment version with no interventions yields an empty list, not Nothing.
        Return lInterventions
    End Function

    ''' <summary>
    ''' Start Intervention
    ''' </summary>
    ''' <remarks>This method is responsible with setting the warning level to "5" which implies
    ''' that the intervention is started/manually started. If it contains sample attach the
    ''' method linked to the intervention sample to intervention equipment sample/method.
    ''' </remarks>
    Friend Sub StartIntervention(ByVal aInterventionDto As InterventionDTO, Optional aIsManualStartIntervention As Boolean = False) Implements IEquipmentInterventions.StartIntervention
        ' The intervention is taken from the freshly loaded full equipment DTO, so only the keys
        ' of the caller's DTO are used to find it. EquipmentId and Version must have values, since
        ' reading Value on a null one throws InvalidOperationException.
        Dim lEquipment As EquipmentFullDTO = Equipment.GetFull(aInterventionDto.EquipmentId.Value, aInterventionDto.Version.Value)
        Dim lOldIntervention As InterventionDTO = lEquipment.Interventions.FirstOrDefault(Function(aInt) aInt.EquipmentId.Value = aInterventionDto.EquipmentId.Value AndAlso aInt.Version.Value = aInterventionDto.Version.Value AndAlso String.Equals(aInt.InterventionId, aInterventionDto.InterventionId))

        If lOldIntervention Is Nothing Then
            Log.ErrorFormat("Intervention {0} of Equipment {1} with Version {2} not found.", aInterventionDto.InterventionId, aInterventionDto.EquipmentId.Value, aInterventionDto.Version.Value)
            Throw New BusinessException(GetTranslatedException("EquipmentIntervention"))
        Else
            ' Level 5 is set on the loaded copy and persisted through the public
            ' UpdateIntervention, which compares the copy with the database row and writes only
            ' the differences.
            lOldIntervention.WarningLevel = 5

            UpdateIntervention(lOldIntervention)

            'Reevaluate equipment warning level because after startIntervention the warning level for intervention changed.
            Equipment.ReevaluateEquipmentWarningLevel(lEquipment)

            ' CreateIntervention creates a sample only when SampleType is set and no unfinished
            ' earlier sample exists. In that case it fills Sample and the parameter group,
            ' parameter and method links on lOldIntervention.
            CreateIntervention(lOldIntervention)

            ' The caller's DTO is brought in line with the started state.
            aInterventionDto.WarningLevel = 5

            ' Sample links are copied back only for interventions with a sample type, and only
            ' when the loaded copy now holds a different sample, so the caller sees a newly
            ' created sample.
            If aInterventionDto.SampleType IsNot Nothing AndAlso Not Object.Equals(aInterventionDto.Sample, lOldIntervention.Sample) Then
                aInterventionDto.Sample = lOldIntervention.Sample
                aInterventionDto.ParameterGroup = lOldIntervention.ParameterGroup
                aInterventionDto.ParameterGroupNode = lOldIntervention.ParameterGroupNode
                aInterventionDto.Parameter = lOldIntervention.Parameter
                aInterventionDto.ParameterNode = lOldIntervention.ParameterNode
                aInterventionDto.Method = lOldIntervention.Method
                aInterventionDto.MethodNode = lOldIntervention.MethodNode
            End If

            ' The entity is re-read to stamp WHAT. Because this runs after CreateIntervention, it
            ' replaces the sample-created marker that method may have set.
            Dim lEquipmentIntervention As RndvEqInt = Session.Context.RndvEqInt.FindFast(Session.Context, aInterventionDto.EquipmentId, aInterventionDto.Version, aInterventionDto.InterventionId)

            'Set what column
            If lOldIntervention.SampleType IsNot Nothing Then
                lEquipmentIntervention.WHAT = If(aIsManualStartIntervention, What.EquipmentInterventionStartedManuallyWithSampleType.ToString(), What.EquipmentInterventionStartedWithSampleType.ToString())
            Else
                lEquipmentIntervention.WHAT = If(aIsManualStartIntervention, What.EquipmentInterventionStartedManuallyWithoutSampleType.ToString(), What.EquipmentInterventionStartedWithoutSampleType.ToString())
            End If

            ' The started event records the SS value of the parent equipment at this moment as
            ' SS_FROM, together with the equipment keys and the intervention id.
            InsertEvent(lEquipmentIntervention.RndvEq, EventType.EquipmentInterventionStarted, New CustomKeyValuePair(Of String, Object)("EQ", aInterventionDto.EquipmentId), New CustomKeyValuePair(Of String, Object)("VERSION", aInterventionDto.Version), New CustomKeyValuePair(Of String, Object)("Intervention", aInterventionDto.InterventionId), New CustomKeyValuePair(Of String, Object)("SS_FROM", lEquipmentIntervention.RndvEq.SS))
        End If
    End Sub

    ''' <summary>
    ''' New method for create intervention (with sample and method of sample)
    ''' </summary>
    Friend Sub CreateIntervention(ByVal aInterventionDto As InterventionDTO) Implements IEquipmentInterventions.CreateIntervention
        ' Get equipment from database in case the current equipment object is not accurate
        Dim lEquipment As EquipmentFullDTO = Equipment.GetFull(aInterventionDto.EquipmentId.Value, aInterventionDto.Version.Value)
        ' The full equipment is re-read before the sample is built from it. Nothing happens unless
        ' SampleType is set and InterventionSampleExecuted returns True, which means no sample is
        ' linked yet or the linked one has an end date. Example: a linked sample without
        ' EXEC_END_DATE means no new sample is created.
        Dim lEquipmentInterventionFromDB As RndvEqInt = Session.Context.RndvEqInt.FindFast(Session.Context, aInterventionDto.EquipmentId, aInterventionDto.Version, aInterventionDto.InterventionId)

        'Verify if intervention has/had sample
        If aInterventionDto.SampleType IsNot Nothing AndAlso InterventionSampleExecuted(aInterventionDto) Then

            'Creating sample for intervention
            Dim lSample = Sample.CreateInterventionSample(aInterventionDto, ScCreatePg.ManualAssignment, lEquipment, Nothing)

            'Update parent info of sample in intervention: Parameter Group, Parameter, Method.
            Dim lMethodMeSample As RndvScMe = Session.Context.RndvScMe.Local.First(Function(aMethod) aMethod.SC = lSample.ID.Value AndAlso aMethod.CALIBRATION = NullableBool.True)
            ' Local holds only entities that the context tracks, so this lookup relies on
            ' CreateInterventionSample having added the method rows to it. First throws
            ' InvalidOperationException when none of them belongs to the sample with CALIBRATION
            ' set.
            aInterventionDto.Sample = lMethodMeSample.SC
            aInterventionDto.ParameterGroup = lMethodMeSample.PG
            aInterventionDto.ParameterGroupNode = lMethodMeSample.PGNODE
            aInterventionDto.Parameter = lMethodMeSample.PA
            aInterventionDto.ParameterNode = lMethodMeSample.PANODE
            aInterventionDto.Method = lMethodMeSample.ME
            aInterventionDto.MethodNode = lMethodMeSample.MENODE


            ' WHAT and the method navigation are set before the DTO, now holding the new links, is
            ' mapped onto the entity. The event that follows records the new sample and the
            ' equipment status.
            lEquipmentInterventionFromDB.WHAT = What.EquipmentInterventionSampleCreated.ToString()
            lEquipmentInterventionFromDB.RndvScMe = lMethodMeSample

            'Mapping intervention.
            CustomMapper.Map(aInterventionDto, lEquipmentInterventionFromDB)

            'Inserting event which will trigger a sequence.
            InsertEvent(lEquipmentInterventionFromDB.RndvEq, EventType.EquipmentSampleCreatedByIntervention, New CustomKeyValuePair(Of String, Object)("EQ", aInterventionDto.EquipmentId), New CustomKeyValuePair(Of String, Object)("VERSION", aInterventionDto.Version), New CustomKeyValuePair(Of String, Object)("Intervention", aInterventionDto.InterventionId), New CustomKeyValuePair(Of String, Object)("SC", aInterventionDto.Sample), New CustomKeyValuePair(Of String, Object)("SS_FROM", lEquipment.Status))
        End If
    End Sub

    ''' <summary>
    ''' Update multiple items of rndv_EQ_INT
    ''' </summary>
    ''' <param name="aNewInterventions">new info</param>
    ''' <param name="aOldInterventions">old info</param>
    ''' <param name="aParentId">Equipment    identifier</param>
    ''' <param name="aParentVersion">Equipment    version</param>
    Friend Function Update(aNewInterventions As List(Of InterventionDTO), aOldInterventions As List(Of InterventionDTO), ByVal aParentId As Decimal, ByVal aParentVersion As Decimal) As Boolean

        ' Sequences are renumbered 1 to n by list position before the comparison, so a renumbering
        ' on its own counts as a difference and gets saved.
        VerifyAndUpdateSequences(aNewInterventions)

        ' Save runs when the list comparison finds any difference or any translation differs. The
        ' return value tells the caller whether Save ran; two identical lists return False and
        ' change nothing.
        If CompareObjectsUtils.GetObjectComparer(GetType(InterventionDTO)).Compare(aNewInterventions, aOldInterventions).Differences.Any() OrElse IsTranslationChanged(aNewInterventions, aOldInterventions) Then
            Save(aNewInterventions, aOldInterventions, aParentId, aParentVersion)

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Pairs each new intervention with its old one by EquipmentId, InterventionId and Version and
    ''' compares only their Translations. The first difference ends the loop with True; otherwise
    ''' the result is False, which includes the case of an empty new list.
    ''' </summary>
    Public Function IsTranslationChanged(aNewInterventions As List(Of InterventionDTO), aOldInterventions As List(Of InterventionDTO)) As Boolean
        Dim lComparison As Boolean

        Dim lComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(InterventionDTO))

        For Each lNewIntervention In aNewInterventions
            Dim lOldIntervention As InterventionDTO = aOldInterventions.FirstOrDefault(Function(aOldIntervention) aOldIntervention.EquipmentId.Equals(lNewIntervention.EquipmentId) AndAlso aOldIntervention.InterventionId.Equals(lNewIntervention.InterventionId) AndAlso aOldIntervention.Version.Equals(lNewIntervention.Version))

            If lComparer.Compare(lNewIntervention.Translations, lOldIntervention.Translations).Differences.Any() Then
                lComparison = True
                Exit For
            End If
        Next

        Return lComparison
    End Function

    ''' <summary>
    ''' Applied when the equipment is used. Count-based and custom interventions have their last
    ''' count raised by one and their warning level recomputed. Interventions of other frequency
    ''' types in the list are ignored.
    ''' </summary>
    Friend Sub HandleInterventionsForEquipmentUsed(aInterventions As IEnumerable(Of InterventionDTO))
        'Warning based on Usage Count
        Dim lCountBasedInterventions = aInterventions.Where(Function(x) x.FrequencyType = FrequencyType.CountBased)

        If lCountBasedInterventions IsNot Nothing Then
            For Each lUsageCountBasedIntervention In lCountBasedInterventions
                Dim lLastCount As Decimal

                'Last Count should be incremented if Count Based Intervention is triggered.
                lLastCount = Session.Context.RndvEqInt.Where(Function(lEqInt) lEqInt.EQ = lUsageCountBasedIntervention.EquipmentId AndAlso lEqInt.VERSION = lUsageCountBasedIntervention.Version AndAlso lEqInt.INTERVENTION = lUsageCountBasedIntervention.InterventionId).Select(Function(lEqInt) lEqInt.LAST_CNT).Single() + 1
                lUsageCountBasedIntervention.LastCount = lLastCount

                ' Sets WarningLevel from the new LastCount and may create an intervention sample.
                ReevaluateCountBasedInterventionWarningLevel(lUsageCountBasedIntervention)

                'Mapping changes to Equipment Intervention table.
                Dim lEquipmentIntervention As RndvEqInt = GetInterventionEntity(lUsageCountBasedIntervention.EquipmentId, lUsageCountBasedIntervention.Version, lUsageCountBasedIntervention.InterventionId)
                ' GetInterventionEntity prefers an entity the context already tracks, so changes
                ' made earlier in the session are mapped onto rather than replaced. The whole DTO,
                ' including the new LastCount and WarningLevel, is written to it.
                CustomMapper.Map(lUsageCountBasedIntervention, lEquipmentIntervention)
            Next
        End If

        'Custom Based Interventions warning.
        Dim lCustomBasedInterventions = aInterventions.Where(Function(x) x.FrequencyType = FrequencyType.Custom)

        If lCustomBasedInterventions IsNot Nothing Then
            For Each lCustomBasedIntervention In lCustomBasedInterventions

                Dim lLastCount As Decimal

                'Last Count should be incremented if Custom Based Intervention is triggered.
                lLastCount = Session.Context.RndvEqInt.Where(Function(lEqInt) lEqInt.EQ = lCustomBasedIntervention.EquipmentId AndAlso lEqInt.VERSION = lCustomBasedIntervention.Version AndAlso lEqInt.INTERVENTION = lCustomBasedIntervention.InterventionId).Select(Function(lEqInt) lEqInt.LAST_CNT).Single() + 1
                lCustomBasedIntervention.LastCount = lLastCount

                'Retrieving warning level for custom based intervention.
                Dim lCustomFunctionName As String = lCustomBasedIntervention.FrequencyCustomFunction
                ' For custom interventions, the warning level comes from the named custom
                ' function, evaluated on an API wrapper around the DTO that already carries the
                ' incremented LastCount.
                Dim lCustomFunction As ICustomInterventionFrequency = CustomFunctionResolver.GetCustomFunction(Of ICustomInterventionFrequency)(lCustomFunctionName)
                Dim lEquipmentIntervention As IEquipmentIntervention = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IEquipmentIntervention)(lCustomBasedIntervention)
                Dim lWarningLevel As Decimal = lCustomFunction.EvaluateCustomInterventionFrequency(lEquipmentIntervention)

                'Mapping changes to Equipment Intervention table.
                Dim lInterventionFromDb As RndvEqInt = GetInterventionEntity(lCustomBasedIntervention.EquipmentId, lCustomBasedIntervention.Version, lCustomBasedIntervention.InterventionId)
                ' The event ids and LAST_SCHED are copied from the entity into the DTO before
                ' mapping, so the mapping keeps the stored schedule instead of writing whatever
                ' the caller's DTO held.
                lCustomBasedIntervention.EventId = lInterventionFromDb.EV_ID
                lCustomBasedIntervention.UpfrontEventId = lInterventionFromDb.UPFRONT_EV_ID
                lCustomBasedIntervention.GraceEventId = lInterventionFromDb.GRACE_EV_ID
                lCustomBasedIntervention.LastScheduled = lInterventionFromDb.LAST_SCHED

                lCustomBasedIntervention.WarningLevel = lWarningLevel
                CustomMapper.Map(lCustomBasedIntervention, lInterventionFromDb)

                'After the count of custom based intervention is incremented we should create and set a new warning.
                If lWarningLevel >= 1 Then
                    ' Any level of 1 or more may create a new intervention sample, subject to
                    ' CreateIntervention's own sample checks.
                    CreateIntervention(lCustomBasedIntervention)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Picks the level from LastCount compared with the upfront threshold, the frequency and the
    ''' grace width. Example with UpfrontValue 8, FrequencyValue 10, GraceValue 3 and both warnings
    ''' on: counts 0 to 7 give 0, 8 to 9 give 1, 10 to 12 give 2, and 13 or more give 3. With grace
    ''' warning off, counts 10 to 12 give 0, because only the third test can then apply. Levels 1 to
    ''' 3 also call CreateIntervention.
    ''' </summary>
    Friend Sub ReevaluateCountBasedInterventionWarningLevel(aIntervention As InterventionDTO)
        If aIntervention.WarningUpfront = NullableBool.True AndAlso aIntervention.LastCount >= aIntervention.UpfrontValue AndAlso aIntervention.LastCount < aIntervention.FrequencyValue Then
            aIntervention.WarningLevel = 1
            CreateIntervention(aIntervention)
        ElseIf aIntervention.WarningGrace() = NullableBool.True AndAlso aIntervention.LastCount >= aIntervention.FrequencyValue AndAlso aIntervention.LastCount < aIntervention.FrequencyValue + aIntervention.GraceValue Then
            aIntervention.WarningLevel = 2
            CreateIntervention(aIntervention)
        ElseIf aIntervention.LastCount >= aIntervention.FrequencyValue + aIntervention.GraceValue Then
            aIntervention.WarningLevel = 3
            CreateIntervention(aIntervention)
        Else
            aIntervention.WarningLevel = 0
        End If
    End Sub

    ''' <summary>
    ''' Gets the database EquipmentIntervention entity based on its PK. In case the entity if found in the local context, it won't call the database and fetch the item, it
    ''' simply returns it right away.
    ''' </summary>
    ''' <param name="aEquipmentId">Equipment Id</param>
    ''' <param name="aEquipmentVersion">Equipment Version</param>
    ''' <param name="aIntervention">Intervention Id</param>
    ''' <remarks>An intervention</remarks>
    Friend Function GetInterventionEntity(aEquipmentId As Decimal?, aEquipmentVersion As Decimal?, aIntervention As String) As RndvEqInt
        ' All three keys are required; a missing id or version, or a blank intervention id, is
        ' rejected before any lookup.
        If Not aEquipmentId.HasValue OrElse Not aEquipmentVersion.HasValue OrElse String.IsNullOrWhiteSpace(aIntervention) Then
            Log.ErrorFormat("The provided Equipment Intervention primary keys are invalid.")
            Throw New BusinessException(GetTranslatedException("EquipmentInterventionPrimaryKeys"))
        End If

        'Attempt to get Equipment Intervention from context
        Dim lEquipmentInterventionFromDb As RndvEqInt = Session.Context.RndvEqInt.Local.SingleOrDefault(Function(x) x.EQ = aEquipmentId.Value AndAlso x.VERSION = aEquipmentVersion.Value AndAlso String.Equals(x.INTERVENTION, aIntervention))

        ' Local includes entities already tracked by the context, added ones among them, so
        ' changes made earlier in the session are returned. SingleOrDefault above throws if more
        ' than one tracked entity matches. The FindFast lookup runs only when nothing matching is
        ' tracked.
        If lEquipmentInterventionFromDb Is Nothing Then
            lEquipmentInterventionFromDb = Session.Context.RndvEqInt.FindFast(Session.Context, aEquipmentId.Value, aEquipmentVersion.Value, aIntervention)

            If lEquipmentInterventionFromDb Is Nothing Then
                Log.ErrorFormat("Intervention {0} of Equipment {1} with Version {2} not found.", aIntervention, aEquipmentId.Value, aEquipmentVersion.Value)
                Throw New BusinessException(GetTranslatedException("InterventionNotFound"))
            End If
        End If

        Return lEquipmentInterventionFromDb
    End Function

    ''' <summary>
    ''' Return intervention from intervention sample
    ''' </summary>
    Friend Function GetInterventionFromInterventionSample(ByVal aSampleId As Decimal) As InterventionDTO Implements IEquipmentInterventions.GetInterventionFromInterventionSample
        ' SingleOrDefault throws when more than one intervention is linked to the sample. When
        ' none is linked, the method returns Nothing, so callers must allow for that.
        Dim lInterventionSample As RndvEqInt = Session.Context.RndvEqInt.SingleOrDefault(Function(x) x.SC.Value = aSampleId)
        If lInterventionSample Is Nothing Then
            Return Nothing
        Else
            Dim lInterventionSampleDto As New InterventionDTO
            CustomMapper.Map(lInterventionSample, lInterventionSampleDto)
            Return lInterventionSampleDto
        End If
    End Function

    ''' <param name="aInterventionDto">Intervention object </param>
    ''' <remarks>This method is responsible with inserting of flag if a time out with the grace period end date was executed.
    ''' </remarks>
    Friend Sub InsertEventForInterventionUpfrontPeriodReachedTimeOutExecuted(ByVal aInterventionDto As InterventionDTO) Implements IEquipmentInterventions.InsertEventForInterventionUpfrontPeriodReachedTimeOutExecuted
        ' The three event methods in this region share one shape: they look up the entity by the
        ' DTO's keys and raise the given event type on its parent equipment, with EQ, VERSION and
        ' Intervention as details.
        Dim lEquipmentIntervention As RndvEqInt =
                Session.Context.RndvEqInt.FindFast(Session.Context, aInterventionDto.EquipmentId, aInterventionDto.Version, aInterventionDto.InterventionId)

        InsertEvent(lEquipmentIntervention.RndvEq, EventType.EquipmentInterventionUpfrontPeriodReachedTimeOutExecuted,
                    New CustomKeyValuePair(Of String, Object)("EQ", aInterventionDto.EquipmentId),
                    New CustomKeyValuePair(Of String, Object)("VERSION", aInterventionDto.Version),
                    New CustomKeyValuePair(Of String, Object)("Intervention", aInterventionDto.InterventionId))
    End Sub

    ''' <param name="aInterventionDto">Intervention object</param>
    ''' <remarks>This method is responsible with inserting of flag if a time out with the final event on grace period end date was executed.
    ''' </remarks>
    Friend Sub InsertEventForInterventionGracePeriodReachedTimeOutExecuted(ByVal aInterventionDto As InterventionDTO) Implements IEquipmentInterventions.InsertEventForInterventionGracePeriodReachedTimeOutExecuted
        ' Same shape as the upfront variant, with the grace-period-reached-executed event type.
        Dim lEquipmentIntervention As RndvEqInt =
                Session.Context.RndvEqInt.FindFast(Session.Context, aInterventionDto.EquipmentId, aInterventionDto.Version, aInterventionDto.InterventionId)

        InsertEvent(lEquipmentIntervention.RndvEq, EventType.EquipmentInterventionGracePeriodReachedTimeOutExecuted,
                    New CustomKeyValuePair(Of String, Object)("EQ", aInterventionDto.EquipmentId),
                    New CustomKeyValuePair(Of String, Object)("VERSION", aInterventionDto.Version),
                    New CustomKeyValuePair(Of String, Object)("Intervention", aInterventionDto.InterventionId))
    End Sub

    ''' <param name="aInterventionDto">Intervention object</param>
    ''' <remarks>This method is responsible with inserting of flag if a time out with the execution date was executed.
    ''' </remarks>
    Friend Sub InsertEventForInterventionTimeOutExecuted(ByVal aInterventionDto As InterventionDTO) Implements IEquipmentInterventions.InsertEventForInterventionTimeOutExecuted
        ' Same shape again, with the plain time-out-executed event type.
        Dim lEquipmentIntervention As RndvEqInt =
                Session.Context.RndvEqInt.FindFast(Session.Context, aInterventionDto.EquipmentId, aInterventionDto.Version, aInterventionDto.InterventionId)

        InsertEvent(lEquipmentIntervention.RndvEq, EventType.EquipmentInterventionTimeOutExecuted,
                    New CustomKeyValuePair(Of String, Object)("EQ", aInterventionDto.EquipmentId),
                    New CustomKeyValuePair(Of String, Object)("VERSION", aInterventionDto.Version),
                    New CustomKeyValuePair(Of String, Object)("Intervention", aInterventionDto.InterventionId))
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Decides whether a new sample may be created. It returns True when the DTO has no sample or
    ''' when the linked sample has EXEC_END_DATE. It returns False when the sample exists without an
    ''' end date or is not found.
    ''' </summary>
    Private Function InterventionSampleExecuted(aInterventionDto As InterventionDTO) As Boolean
        If (aInterventionDto.Sample IsNot Nothing) Then
            Dim lSampleFromDb As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Session.Context, aInterventionDto.Sample)
            If lSampleFromDb IsNot Nothing AndAlso lSampleFromDb.EXEC_END_DATE IsNot Nothing Then
                Return True
            End If

            Return False
        End If

        ' Having no sample linked yet counts as executed, so the first sample can be created.
        Return True
    End Function

    ''' <summary>
    ''' Used by ValidateIntervention. It clears the sample link, re-evaluates the equipment warning
    ''' level from a freshly loaded full equipment DTO, and raises the validated event with that
    ''' DTO's Status as SS_FROM.
    ''' </summary>
    Private Sub Validation(ByVal aInterventionDto As InterventionDTO, ByVal aInterventionFromDb As RndvEqInt)
        'Remove sample from intervention. Equipment Intervention
        RemoveInterventionSample(aInterventionFromDb)

        Dim lEquipment As EquipmentFullDTO = Equipment.GetFull(aInterventionDto.EquipmentId.Value, aInterventionDto.Version.Value)
        Equipment.ReevaluateEquipmentWarningLevel(lEquipment)

        InsertEvent(aInterventionFromDb.RndvEq, EventType.EquipmentInterventionValidated,
                    New CustomKeyValuePair(Of String, Object)("EQ", aInterventionDto.EquipmentId),
                    New CustomKeyValuePair(Of String, Object)("VERSION", aInterventionDto.Version),
                    New CustomKeyValuePair(Of String, Object)("Intervention", aInterventionDto.InterventionId),
                    New CustomKeyValuePair(Of String, Object)("SS_FROM", lEquipment.Status))
    End Sub

    ''' <summary>
    ''' Mirror of Validation for InvalidateIntervention; the two differ only in the event type.
    ''' </summary>
    Private Sub Invalidation(ByVal aInterventionDto As InterventionDTO, ByVal aInterventionFromDb As RndvEqInt)
        'Remove sample from intervention. Equipment Intervention
        RemoveInterventionSample(aInterventionFromDb)

        Dim lEquipment As EquipmentFullDTO = Equipment.GetFull(aInterventionDto.EquipmentId.Value, aInterventionDto.Version.Value)
        Equipment.ReevaluateEquipmentWarningLevel(lEquipment)

        InsertEvent(aInterventionFromDb.RndvEq, EventType.EquipmentInterventionInvalidated,
                    New CustomKeyValuePair(Of String, Object)("EQ", aInterventionDto.EquipmentId),
                    New CustomKeyValuePair(Of String, Object)("VERSION", aInterventionDto.Version),
                    New CustomKeyValuePair(Of String, Object)("Intervention", aInterventionDto.InterventionId),
                    New CustomKeyValuePair(Of String, Object)("SS_FROM", lEquipment.Status))
    End Sub

    ''' <summary>
    ''' Sets SC, PG, PA, ME and their node columns to Nothing, so that InterventionSampleExecuted
    ''' later finds no linked sample.
    ''' </summary>
    Private Sub RemoveInterventionSample(ByRef lEqInt As RndvEqInt)
        lEqInt.SC = Nothing
        lEqInt.PG = Nothing
        lEqInt.PGNODE = Nothing
        lEqInt.PA = Nothing
        lEqInt.PANODE = Nothing
        lEqInt.ME = Nothing
        lEqInt.MENODE = Nothing
    End Sub

    ''' <summary>
    ''' For time-based interventions, existing events are deleted first because the first Schedule
    ''' overload always creates new rows; the next date is then computed and scheduled. For custom
    ''' interventions, events are deleted and the custom function is run. Other frequency types are
    ''' left alone.
    ''' </summary>
    Private Sub RescheduleIntervention(ByVal aInterventionFromDb As RndvEqInt)
        If aInterventionFromDb.FREQ_TP = FrequencyType.TimeBased Then
            'Is frequency time based
            If IsInterventionScheduled(aInterventionFromDb.EQ, aInterventionFromDb.VERSION, aInterventionFromDb.INTERVENTION) Then
                'Is the intervention scheduled already
                DeleteSchedule(aInterventionFromDb.EQ, aInterventionFromDb.VERSION, aInterventionFromDb.INTERVENTION)
            End If

            Schedule(aInterventionFromDb.EQ, aInterventionFromDb.VERSION, aInterventionFromDb.INTERVENTION)
        End If

        If aInterventionFromDb.FREQ_TP = FrequencyType.Custom Then
            'Is frequency custom
            If IsInterventionScheduled(aInterventionFromDb.EQ, aInterventionFromDb.VERSION, aInterventionFromDb.INTERVENTION) Then
                'Is the intervention scheduled already
                DeleteSchedule(aInterventionFromDb.EQ, aInterventionFromDb.VERSION, aInterventionFromDb.INTERVENTION)
            End If

            Dim lInterventionDto As InterventionDTO = New InterventionDTO
            ' The DTO snapshot is taken from this entity after its warning level and count were
            ' reset by ValidateIntervention, and it is what the custom function is evaluated
            ' against.
            CustomMapper.Map(aInterventionFromDb, lInterventionDto)
            Dim lCustomRevisionIntervalFormulaName As [String] = lInterventionDto.FrequencyCustomFunction
            Dim lCustomFunction As ICustomInterventionFrequency = CustomFunctionResolver.GetCustomFunction(Of ICustomInterventionFrequency)(lCustomRevisionIntervalFormulaName)
            Dim lEquipmentIntervention As IEquipmentIntervention = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IEquipmentIntervention)(lInterventionDto)
            lCustomFunction.EvaluateCustomInterventionFrequency(lEquipmentIntervention)
        End If
    End Sub

    ''' <summary>
    ''' Unschedules time-based and custom interventions that have any positive event id. Other types
    ''' and unscheduled interventions are left untouched, so callers can invoke this without
    ''' checking first.
    ''' </summary>
    Private Sub DeleteScheduledIntervention(ByVal aInterventionFromDb As RndvEqInt)
        If aInterventionFromDb.FREQ_TP = FrequencyType.TimeBased OrElse aInterventionFromDb.FREQ_TP = FrequencyType.Custom Then
            'Is frequency time based or custom
            If IsInterventionScheduled(aInterventionFromDb.EQ, aInterventionFromDb.VERSION, aInterventionFromDb.INTERVENTION) Then
                'Is the intervention scheduled already
                DeleteSchedule(aInterventionFromDb.EQ, aInterventionFromDb.VERSION, aInterventionFromDb.INTERVENTION)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Renumbers by list position, so the supplied order decides the numbers rather than any
    ''' existing Sequence values. Example: sequences 5, null, 2 become 1, 2, 3, while a list already
    ''' numbered 1, 2, 3 stays unchanged.
    ''' </summary>
    Private Sub VerifyAndUpdateSequences(aItems As IEnumerable(Of InterventionDTO))
        ' Set default sequences starting with 1
        For lSeq As Integer = 0 To aItems.Count - 1
            Dim lItem As InterventionDTO = aItems.ElementAtOrDefault(lSeq)

            If lItem.Sequence IsNot Nothing AndAlso lItem.Sequence = lSeq + 1 Then
                Continue For
            End If

            lItem.Sequence = lSeq + 1
        Next
    End Sub

    ''' <summary>
    ''' Delete Old Interventions of Equipment and save new ones
    ''' </summary>
    ''' <param name="aNewInterventions">new info</param>
    ''' <param name="aOldInterventions">old info</param>
    ''' <param name="aParentId">Equipment    identifier</param>
    ''' <param name="aParentVersion">Equipment    version</param>
    Private Sub Save(aNewInterventions As IEnumerable(Of InterventionDTO), aOldInterventions As ICollection(Of InterventionDTO), aParentId As Decimal, aParentVersion As Decimal)
        ' Set parent identifier and version on each item
        For Each lItem As InterventionDTO In aNewInterventions
            ' Every new DTO is stamped with the parent equipment id and version, so the matching
            ' below uses the parent's keys whatever the DTO held before.
            lItem.EquipmentId = aParentId
            lItem.Version = aParentVersion

            ' A repeated InterventionId in the new list aborts the save before any intervention is
            ' written. Example: a list A, B, A throws on its first item.
            If aNewInterventions.ToList().FindAll(Function(x) x.InterventionId.Equals(lItem.InterventionId)).Count > 1 Then
                Throw New BusinessException(String.Format(GetTranslatedException("MultipleInterventions")))
            End If
        Next

        For Each lNewIntervention In aNewInterventions
            Dim lOldIntervention = aOldInterventions.FirstOrDefault(Function(aOldIntervention) aOldIntervention.EquipmentId.Equals(lNewIntervention.EquipmentId) AndAlso aOldIntervention.InterventionId.Equals(lNewIntervention.InterventionId) AndAlso aOldIntervention.Version.Equals(lNewIntervention.Version))
            Dim lItem As RndvEqInt = Session.Context.RndvEqInt.FindFast(Session.Context, lNewIntervention.EquipmentId, lNewIntervention.Version, lNewIntervention.InterventionId)

            If lOldIntervention IsNot Nothing Then
                ' Matched old items are removed from the caller's collection, so after this loop
                ' it holds only the interventions dropped from the new list. Example: old A, B, C
                ' and new A, C, D update A and C, add D, and leave B for deletion.
                aOldInterventions.Remove(lOldIntervention)
            End If

            AddOrUpdate(lNewIntervention, lOldIntervention, lItem)
        Next

        ' Delete all interventions that have been removed in the current update
        For Each lItem In (From lOldIntervention As InterventionDTO
                           In aOldInterventions
                           Select New With {.lItemFromDatabase = Session.Context.RndvEqInt.FindFast(Session.Context, lOldIntervention.EquipmentId, lOldIntervention.Version, lOldIntervention.InterventionId)})
            ' Each remaining old intervention that still has a row is removed from the context.
            ' The audit description is set before the removal and WHAT after it.
            If lItem.lItemFromDatabase IsNot Nothing Then
                lItem.lItemFromDatabase.SetAuditWhatDescription(What.EquipmentInterventionRemoved.ToString(), Session, Nothing, Nothing)
                Session.Context.RndvEqInt.RemoveFast(Session.Context, lItem.lItemFromDatabase)
                lItem.lItemFromDatabase.WHAT = What.EquipmentInterventionRemoved.ToString()
            End If
        Next
    End Sub

    ''' <summary>
    ''' A missing entity means the intervention is new. Translations are written in both cases.
    ''' </summary>
    Private Sub AddOrUpdate(aNewIntervention As InterventionDTO, aOldIntervention As InterventionDTO, ByVal aItemFromDb As RndvEqInt)
        'The intervention header does not exist in the database (primary key InterventionId, EquipmentId and Version)or null values on the Intervention objects
        If aItemFromDb Is Nothing Then
            AddIntervention(aNewIntervention)
        Else
            UpdateIntervention(aNewIntervention, aOldIntervention, aItemFromDb)
        End If
        'Insert Intervention Translations
        MultiLanguage.UpdateTranslations(aNewIntervention)
    End Sub

    Private Sub AddIntervention(ByVal aNewIntervention As InterventionDTO)
        Dim lEquipmentIntervention As RndvEqInt

        'The intervention header does not exist in the database
        lEquipmentIntervention = New RndvEqInt
        CustomMapper.Map(aNewIntervention, lEquipmentIntervention)
        ' WHAT depends on whether the DTO arrives with a LastScheduled date already set.
        If aNewIntervention.LastScheduled IsNot Nothing Then
            lEquipmentIntervention.WHAT = What.EquipmentInterventionScheduledByScheduler.ToString()
        Else
            lEquipmentIntervention.WHAT = What.EquipmentInterventionAdded.ToString()
        End If

        'Add the object to the database
        Session.Context.RndvEqInt.AddFast(Session.Context, lEquipmentIntervention)
    End Sub

    ''' <summary>
    ''' The old state is the caller's old DTO when one is given, otherwise the database row mapped
    ''' to a DTO. If no difference is found, the entity is left untouched.
    ''' </summary>
    Private Sub UpdateIntervention(ByVal aNewIntervention As InterventionDTO, ByVal aOldIntervention As InterventionDTO, ByVal aItemFromDb As RndvEqInt)
        'The intervention header exists in the database
        'First check if the header is different between memory object and object in db
        Dim lCompObjects As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(InterventionDTO))
        Dim lComparison As ComparisonResult
        Dim lOldState As New InterventionDTO

        If aOldIntervention IsNot Nothing Then
            lOldState = aOldIntervention
        Else
            CustomMapper.Map(aItemFromDb, lOldState)
        End If

        ' The comparison uses the shared comparer configured for InterventionDTO, the same one
        ' used by Update.
        lComparison = lCompObjects.Compare(aNewIntervention, lOldState)
        'If the previous values have been read or saved from/in the db then execute the next lines
        If lComparison.Differences.Any() Then 'An item changed
            'Calculating the real modification by comparing the current object with the one in db
            Dim lRealObject = New InterventionDTO()
            CustomMapper.Map(aItemFromDb, lRealObject) 'Reading the object from db that will be modified by the compare functionality - the read must be before the SetObjectDifferenceOnly call

            ' As used here, the detected differences are laid onto lRealObject. The entity
            ' therefore receives the current database values with only the changed fields
            ' replaced, and fields this edit did not touch keep their database values.
            Call lComparison.SetObjectDifferenceOnly(lRealObject)
            CustomMapper.Map(lRealObject, aItemFromDb)  'Preparing the object attached to the context for update

            ' Count-based interventions have their upfront and grace units forced to CountBased
            ' after mapping, whatever the DTO held.
            If aItemFromDb.FREQ_TP = FrequencyType.CountBased Then
                aItemFromDb.UPFRONT_UNIT = "CountBased"
                aItemFromDb.GRACE_UNIT = "CountBased"
            End If

            ' A change to LastScheduled marks the row as a schedule change; any other change marks
            ' it as a plain update.
            If lComparison.Differences.Any(Function(x) x.PropertyName = "LastScheduled") Then
                aItemFromDb.WHAT = What.ScheduledInterventionTimeBasedModified.ToString()
            Else
                aItemFromDb.WHAT = What.EquipmentInterventionUpdated.ToString()
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Created on first read with this object's session and reused afterwards; the TimeZone and
    ''' Equipment properties follow the same pattern.
    ''' </summary>
    Private ReadOnly Property Sample As RnD.BusinessLayer.EF.Sample.Sample
        Get
            If mSample Is Nothing Then
                mSample = New RnD.BusinessLayer.EF.Sample.Sample(Session)
            End If
            Return mSample
        End Get
    End Property

    ''' <summary>
    ''' Supplies ClientTimeZoneNow for the CreatedOn stamp of every timed event written here.
    ''' </summary>
    Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
        Get
            If mTimeZone Is Nothing Then
                mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
            End If
            Return mTimeZone
        End Get
    End Property

    ''' <summary>
    ''' Used for full equipment loads and for equipment warning-level re-evaluation.
    ''' </summary>
    Private ReadOnly Property Equipment As Equipment
        Get
            If mEquipment Is Nothing Then
                mEquipment = New Equipment(Session)
            End If
            Return mEquipment
        End Get
    End Property

End Class
End Namespace

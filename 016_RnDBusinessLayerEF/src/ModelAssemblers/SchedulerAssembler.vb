Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Maps scheduler events (RndvSchEv) and their test plan rows (RndvSchEvTestPlan) to and from
    ''' the scheduler DTOs. Info cards, test plan and attributes of a full event are filled by the
    ''' caller.
    ''' </summary>
    Public Class SchedulerAssembler

#Region " Explicit projections "

        ''' <summary>
        ''' The event's header columns. Its status description stays Nothing when no status row
        ''' is loaded.
        ''' </summary>
        Friend Shared ReadOnly RndvScchEv_LightMapper As Expression(Of Func(Of RndvSchEv, SchedulerEventHeaderDTO)) =
            Function(aSource As RndvSchEv) New SchedulerEventHeaderDTO With {
                .ID = aSource.EV,
                .ScheduleID = aSource.SCH,
                .Title = aSource.TITLE,
                .StartDate = aSource.START_DATE,
                .EndDate = aSource.END_DATE,
                .CreatedBy = aSource.CREATED_BY,
                .EventTemplate = aSource.ET,
                .EventTemplateVersion = aSource.ET_VERSION,
                .IsAllDay = aSource.IS_ALL_DAY,
                .RecurrenceRule = aSource.RECURRENCE_RULE,
                .RecurrenceException = aSource.RECURRENCE_EXCEPTION,
                .RecurrenceId = aSource.RECURRENCE_ID,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .StatusDescription = If(aSource.RndvSs Is Nothing, Nothing, aSource.RndvSs.DESCRIPTION),
                .LogHistory = aSource.LOG_HS,
                .AllowModify = aSource.ALLOW_MODIFY,
                .Active = aSource.ACTIVE,
                .AccessRight = aSource.AR
            }

        ''' <summary>
        ''' The same columns as RndvScchEv_LightMapper, into a full DTO.
        ''' </summary>
        Friend Shared ReadOnly RndvScchEv_Mapper As Expression(Of Func(Of RndvSchEv, SchedulerEventFullDTO)) =
            Function(aSource As RndvSchEv) New SchedulerEventFullDTO With {
                .ID = aSource.EV,
                .ScheduleID = aSource.SCH,
                .Title = aSource.TITLE,
                .StartDate = aSource.START_DATE,
                .EndDate = aSource.END_DATE,
                .CreatedBy = aSource.CREATED_BY,
                .EventTemplate = aSource.ET,
                .EventTemplateVersion = aSource.ET_VERSION,
                .IsAllDay = aSource.IS_ALL_DAY,
                .RecurrenceRule = aSource.RECURRENCE_RULE,
                .RecurrenceException = aSource.RECURRENCE_EXCEPTION,
                .RecurrenceId = aSource.RECURRENCE_ID,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .StatusDescription = If(aSource.RndvSs Is Nothing, Nothing, aSource.RndvSs.DESCRIPTION),
                .LogHistory = aSource.LOG_HS,
                .AllowModify = aSource.ALLOW_MODIFY,
                .Active = aSource.ACTIVE,
                .AccessRight = aSource.AR
            }

        ''' <summary>
        ''' One object of an event's test plan; descriptions are filled by the caller from the
        ''' object the row names.
        ''' </summary>
        Friend Shared ReadOnly SchedulerEventTestPlan As Expression(Of Func(Of RndvSchEvTestPlan, SchedulerEventTestPlanDTO)) =
            Function(aSource As RndvSchEvTestPlan) New SchedulerEventTestPlanDTO With {
                .ID = aSource.ID,
                .ParentId = aSource.PARENT_ID,
                .EventId = aSource.EV,
                .ObjectType = aSource.OBJ_TYPE,
                .ObjectId = aSource.OBJ_ID,
                .ObjectVersion = aSource.OBJ_VERSION,
                .ObjectNode = aSource.OBJ_NODE,
                .ObjectContext = aSource.OBJ_CONTEXT,
                .ObjectContextKey1 = aSource.OBJ_CONTEXT_KEY1,
                .ObjectContextKey2 = aSource.OBJ_CONTEXT_KEY2,
                .ObjectContextKey3 = aSource.OBJ_CONTEXT_KEY3,
                .ObjectContextKey4 = aSource.OBJ_CONTEXT_KEY4,
                .ObjectContextKey5 = aSource.OBJ_CONTEXT_KEY5,
                .AssignmentState = aSource.ASSIGNMENT_STATE,
                .IsDefintion = If(aSource.IS_DEFINITION, False),
                .HasChildren = If(aSource.HAS_CHILDREN, False),
                .Loaded = If(aSource.LOADED, False)
            }

#End Region

#Region " Explicit mapping "

        ''' <summary>
        ''' Writes the columns a user edits on an event. Key, schedule, template and creation
        ''' columns are left as they are; the caller recomputes dates and duration afterwards.
        ''' </summary>
        Friend Sub Map(ByVal source As SchedulerEventFullDTO, ByVal destination As RndvSchEv)
            If source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If

            If destination Is Nothing Then
                Throw New ArgumentNullException("destination")
            End If

            destination.TITLE = source.Title
            destination.START_DATE = source.StartDate
            destination.END_DATE = source.EndDate
            destination.IS_ALL_DAY = source.IsAllDay
            destination.RECURRENCE_RULE = source.RecurrenceRule
            destination.RECURRENCE_EXCEPTION = source.RecurrenceException
            destination.RECURRENCE_ID = source.RecurrenceId
            destination.LC = source.LifeCycle
            destination.LC_VERSION = source.LifecycleVersion
            destination.SS = source.Status
            destination.LOG_HS = source.LogHistory
        End Sub

#End Region

    End Class
End Namespace

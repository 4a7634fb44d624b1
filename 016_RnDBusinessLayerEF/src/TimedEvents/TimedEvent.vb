Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.TimedEvents
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.ExtensionMethods

Namespace TimedEvents
    ''' <summary>
    ''' Timed events (RndvEvTimed rows) written as the event data conversion writes them. Creating,
    ''' moving or deleting one also queues it on the session for the time-based event scheduler,
    ''' which the session hands the queue to when it saves.
    ''' </summary>
    Public Class TimedEvent
        Inherits BusinessObject
        Implements ITimedEvent

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' An event without EvSeq takes the next RndvEvTimed sequence value. Returns the event id.
        ''' </summary>
        Public Function Create(aEventData As TimedEventData, Optional ByVal aSchedudleTask As Boolean = True) As Decimal Implements ITimedEvent.Create
            ' EvSeq is nullable, and the two-argument If returns it when it has a value. So
            ' SequenceGenerator is called, and a sequence value used up, only when the caller gave
            ' no id; an id the caller supplies is stored as it is.
            Dim lEvent As New RndvEvTimed With {.EV_SEQ = If(aEventData.EvSeq, SequenceGenerator.GetSequence(Of RndvEvTimed)())}
            Fill(lEvent, aEventData)
            Session.Context.RndvEvTimed.AddFast(Session.Context, lEvent)
            ' With aSchedudleTask False the row is still stored, but nothing is queued for the
            ' scheduler; the event is only queued later if Update is called for it.
            If aSchedudleTask Then
                Schedule(lEvent, TimedEventSchedule.TimedEventSchedulingOperation.CreateOrUpdate)
            End If
            Return lEvent.EV_SEQ
        End Function

        ''' <summary>
        ''' The stored event with the data's EvSeq takes the new data and is scheduled again.
        ''' </summary>
        Public Sub Update(ByVal aEventData As TimedEventData) Implements ITimedEvent.Update
            ' Reads a tracked row, so the values Fill writes below are saved with the context; no
            ' AddFast is needed here.
            Dim lEvent = Session.Context.RndvEvTimed.FirstOrDefault(Function(x) x.EV_SEQ = aEventData.EvSeq)
            If lEvent Is Nothing Then
                Throw New BusinessException(String.Format("Timed event {0} does not exist.", aEventData.EvSeq))
            End If
            Fill(lEvent, aEventData)
            ' Queued again as CreateOrUpdate, so a changed ExecuteAt reaches the scheduler
            ' together with the new data.
            Schedule(lEvent, TimedEventSchedule.TimedEventSchedulingOperation.CreateOrUpdate)
        End Sub

        ''' <summary>
        ''' False when there is no such event.
        ''' </summary>
        Public Function Delete(ByVal aEventId As Decimal) As Boolean Implements ITimedEvent.Delete
            Dim lEvent = Session.Context.RndvEvTimed.FirstOrDefault(Function(x) x.EV_SEQ = aEventId)
            If lEvent Is Nothing Then
                Return False
            End If
            ' The Delete entry is built from the row's id, EXECUTE_AT and EV_TP, and is queued
            ' before the row is marked for removal. Both the queue and the removal take effect
            ' when the session saves.
            Schedule(lEvent, TimedEventSchedule.TimedEventSchedulingOperation.Delete)
            Session.Context.RndvEvTimed.Remove(lEvent)
            Return True
        End Function

        ''' <summary>
        ''' The event data of an entity: its keys, type, life cycle and status, stamped with the
        ''' session's user and the client's current time.
        ''' </summary>
        Public Function GenerateEventData(ByVal aEntity As IEntityWithLifecycle, ByVal aEventType As EventType, ByVal aExecutionDate As DateTimeOffset, ByVal aEventDetails As List(Of CustomKeyValuePair(Of String, Object))) As TimedEventData Implements ITimedEvent.GenerateEventData
            ' CType throws an InvalidCastException when the entity does not also implement
            ' IEntity.
            Dim lEntity = CType(aEntity, IEntity)
            ' GetObjectType maps an EF proxy type back to the entity class, so the
            ' ObjectTypeAttribute declared on that class is found. The attribute is not searched
            ' on base types; an entity without it gives an ObjectType of Nothing.
            Dim lObjectType = Data.Entity.Core.Objects.ObjectContext.GetObjectType(aEntity.GetType()).
                GetCustomAttributes(GetType(ObjectTypeAttribute), False).Cast(Of ObjectTypeAttribute)().FirstOrDefault()
            ' ObjectIds keeps every key value. ObjectId is set only when the first key value is a
            ' Decimal: a key of (12D) gives ObjectId 12, while a key starting with a string gives
            ' Nothing.
            Dim lKeys = lEntity.GetPrimaryKey()
            Return New TimedEventData With {
                .ClientId = Session.User.DatabaseUser,
                .CreatedOn = New Timezone.TimeZone(Session).ClientTimeZoneNow(),
                .EventDetails = aEventDetails,
                .EventType = aEventType,
                .ExecuteAt = aExecutionDate,
                .ObjectIds = lKeys,
                .ObjectId = If(lKeys.Count > 0 AndAlso TypeOf lKeys(0).Value Is Decimal, CType(lKeys(0).Value, Decimal?), Nothing),
                .ObjectLifeCycle = aEntity.LC,
                .ObjectLifeCycleVersion = aEntity.LC_VERSION,
                .ObjectStatus = aEntity.SS,
                .ObjectType = If(lObjectType Is Nothing, Nothing, lObjectType.ObjectType),
                .UserId = Session.User.UserId}
        End Function

        ''' <summary>
        ''' Writes every column except EV_SEQ. Create and Update share it, so both store the same
        ''' layout: enum descriptions as text and details and keys serialized.
        ''' </summary>
        Private Shared Sub Fill(aEvent As RndvEvTimed, aEventData As TimedEventData)
            aEvent.CREATED_ON = aEventData.CreatedOn
            aEvent.CLIENT_ID = aEventData.ClientId
            aEvent.EV_TP = aEventData.EventType.GetDescription()
            aEvent.EV_DETAILS = EventDetailsSerializer.Serialize(aEventData.EventDetails)
            aEvent.OBJECT_TP = aEventData.ObjectType.GetDescription()
            ' A Nothing ObjectId turns into an empty string here, because Nullable.ToString gives
            ' "" when there is no value.
            aEvent.OBJECT_ID = aEventData.ObjectId.ToString()
            aEvent.OBJECT_IDS = ObjectIdsSerializer.Serialize(aEventData.ObjectIds)
            aEvent.OBJECT_LC = aEventData.ObjectLifeCycle
            aEvent.OBJECT_LC_VERSION = aEventData.ObjectLifeCycleVersion
            aEvent.OBJECT_SS = aEventData.ObjectStatus
            aEvent.EXECUTE_AT = aEventData.ExecuteAt
            aEvent.USERID = aEventData.UserId
        End Sub

        ''' <summary>
        ''' Each queue entry copies the stored row's id, execution time and type text, so it matches
        ''' what Fill has just written.
        ''' </summary>
        Private Sub Schedule(aEvent As RndvEvTimed, aOperation As TimedEventSchedule.TimedEventSchedulingOperation)
            Session.PutTimedEventSchedule(New TimedEventSchedule With {.EventId = aEvent.EV_SEQ,
                                                                       .ExecutionDate = aEvent.EXECUTE_AT,
                                                                       .Description = aEvent.EV_TP,
                                                                       .Operation = aOperation})
        End Sub

    End Class
End Namespace

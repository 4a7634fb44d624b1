' Declares create, update and delete of timed events described by TimedEventData. It also declares
' building that data from an entity with a lifecycle, an event type, an execution time and
' key-value details.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Common.Interfaces

Namespace TimedEvents
    Public Interface ITimedEvent
        ''' <summary>
        ''' aSchedudleTask defaults to True when omitted. The returned Decimal identifies the
        ''' created event, and Delete takes that kind of id.
        ''' </summary>
        Function Create(aEventData As TimedEventData, Optional ByVal aSchedudleTask As Boolean = True) As Decimal
        Sub Update(ByVal aEventData As TimedEventData)
        Function Delete(ByVal aEventId As Decimal) As Boolean
        Function GenerateEventData(ByVal aEntity As IEntityWithLifecycle, ByVal aEventType As EventType, ByVal aExecutionDate As DateTimeOffset, ByVal aEventDetails As List(Of CustomKeyValuePair(Of String, Object))) As TimedEventData
    End Interface
End Namespace

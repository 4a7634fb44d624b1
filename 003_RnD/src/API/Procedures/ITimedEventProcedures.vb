' Schedules a timed event for an object with a life cycle and returns the new event's decimal id.
Imports RnD.Common
Imports RnD.Common.Utilities
Imports RnD.Model
Imports RnD.Model.Interfaces

Namespace API.Procedures
  Public Interface ITimedEventProcedures
    ''' <summary>
    ''' aScheduleTask defaults to True. Event details are passed as pairs of string keys and object
    ''' values.
    ''' </summary>
    Function Create(ByVal aEntity As ICustomizationObjectWithLifeCycle, ByVal aEventType As EventType, ByVal aExecutionDate As DateTimeOffset, ByVal aEventDetails As List(Of CustomKeyValuePair(Of String, Object)), Optional aScheduleTask As Boolean = True) As Decimal

  End Interface

End Namespace

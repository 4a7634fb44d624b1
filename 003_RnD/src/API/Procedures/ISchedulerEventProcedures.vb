' Looks up a scheduler event by its nullable decimal id.
Namespace API.Procedures
  Public Interface ISchedulerEventProcedures
    Function GetSchedulerEvent(ByVal aEventId As Nullable(Of Decimal)) As Model.ISchedulerEvent

  End Interface

End Namespace

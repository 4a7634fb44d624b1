' Custom step that runs with a scheduler event id and the sample created for that event.
Namespace CustomFunctionTypes
  Public Interface ICopyValuesAfterSchedulerEventSampleCreation
    Inherits Common.CustomFunctions.IBaseCustomFunction

    Sub Execute(ByVal aEventId As Decimal, ByVal aSample As Model.ISample)

  End Interface
End Namespace

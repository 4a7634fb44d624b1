' Training request operations: recreating a training, handling a set execution date, and deleting
' a planned event.
Imports RnD.Common

Namespace API.Procedures
  Public Interface ITrainingProcedures
    Sub RecreateTraining(ByVal aTrainingRqId As Decimal)
    Function PostExecutionDateSet(ByVal aTrainingRqId As Decimal) As List(Of Utilities.CustomKeyValuePair(Of String, Decimal))
    Sub DeletePlannedEvent(ByVal aEventId As Decimal)

  End Interface
End Namespace

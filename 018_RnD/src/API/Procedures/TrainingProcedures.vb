' Passes training operations to the factory's Training service, each keyed by a Decimal
' identifier, with no checks or state of its own.
Imports RnD.BusinessLayer.EF.Factory

Namespace API.Procedures
    Friend Class TrainingProcedures
        Inherits Procedure
        Implements ITrainingProcedures

        Public Sub New(aBusinessObjectFactory As BusinessObjectFactory)
            MyBase.New(aBusinessObjectFactory)
        End Sub

        ''' <summary>
        ''' Recreating a training is done by the service's ReplanTraining, called with the same
        ''' request id.
        ''' </summary>
        Public Sub RecreateTraining(aTrainingRqId As Decimal) Implements ITrainingProcedures.RecreateTraining
            BusinessObjectFactory.Training.ReplanTraining(aTrainingRqId)
        End Sub

        ''' <summary>
        ''' The result comes straight from the service's PostExpirationDateSet, as a list of string
        ''' keys paired with Decimal values.
        ''' </summary>
        Public Function PostExecutionDateSet(aTrainingRqId As Decimal) As List(Of Common.Utilities.CustomKeyValuePair(Of String, Decimal)) Implements ITrainingProcedures.PostExecutionDateSet
            Return BusinessObjectFactory.Training.PostExpirationDateSet(aTrainingRqId)
        End Function

        ''' <summary>
        ''' Removes the planned event with the given id through the service and returns nothing.
        ''' </summary>
        Public Sub DeletePlannedEvent(aEventId As Decimal) Implements ITrainingProcedures.DeletePlannedEvent
            BusinessObjectFactory.Training.DeletePlannedEvent(aEventId)
        End Sub
    End Class
End Namespace

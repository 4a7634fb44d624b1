' Handles a training-expired event by reading the training identifier from the event details and
' marking that training as expired through the competence management business layer.
Imports RnD.BusinessLayer.EF.Base

Namespace EventHandler
Public Class TrainingExpiredEventHandler
    Inherits SessionObject
    Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler

    Private ReadOnly mEvent As RnD.BusinessLayer.EF.EventManager.EventData

    Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), _
                    aEvent As RnD.BusinessLayer.EF.EventManager.EventData)

        MyBase.New(aSession)

        mEvent = aEvent
    End Sub

    Public Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process

        ' Parsing with the invariant culture keeps the decimal separator independent of the server
        ' locale, so a value such as "12.5" reads as 12.5 on every machine.
        Dim aTrainingID As Decimal = Convert.ToDecimal(mEvent.EventDetails.Find(Function(x) x.Key.Equals("TrainingId")).Value, Globalization.CultureInfo.InvariantCulture)
        Dim aTraining As New RnD.BusinessLayer.EF.CompetenceManagement.Training(Session)

        aTraining.ChangeStatusToExpired(aTrainingID)
    End Sub

End Class
End Namespace

' Reads the competence id from the event details and asks the Training business object, built on
' the same session, to plan training for the users of that competence.
Imports System.Globalization
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.CompetenceManagement
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.EventManager.Interfaces

Namespace EventHandler
Public Class CompetenceUpdatedEventHandler
    Inherits BusinessLayer.EF.Base.SessionObject
    Implements IEventHandler

    Private ReadOnly mEvent As BusinessLayer.EF.EventManager.EventData

    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aEvent As BusinessLayer.EF.EventManager.EventData)
        MyBase.New(aSession)
        mEvent = aEvent
    End Sub

    Public Sub Process() Implements IEventHandler.Process
        ' The value is parsed with the invariant culture, so "12.5" reads as 12.5 on any server;
        ' without a "CompetenceId" detail, Find returns Nothing and reading Value throws.
        Dim competenceId As Decimal = Convert.ToDecimal(mEvent.EventDetails.Find(Function(x) x.Key.Equals("CompetenceId")).Value, CultureInfo.InvariantCulture)

        Dim trainingBal As New Training(Session)
        trainingBal.PlanTrainingForUsers(competenceId)

    End Sub

End Class
End Namespace

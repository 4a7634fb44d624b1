' Deletes the scheduler object tied to an event. The session's domain object factory builds that
' object from the event data, and it is deleted via its IRemovableObject interface.
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.EventManager.DomainModel.Interfaces
Imports LorriVio.Logger

Namespace EventHandler
Public Class DeleteSchedulerEventHandler
    Inherits BusinessLayer.EF.Base.SessionObject
    Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler
    Private mEvent As EventData
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(DeleteSchedulerEventHandler))


    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aEvent As EventData)
        MyBase.New(aSession)
        mEvent = aEvent

        sLogger.Info("DeleteSchedulerEventHandler instance created.")
    End Sub

    Public Overridable Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process
        sLogger.Info("DeleteSchedulerEventHandler: processing started.")
        Dim domainFactory As New DomainObjectFactory(Session)

        ' Relies on the factory returning an IRemovableObject for this event, since Delete runs
        ' immediately with no prior check.
        Dim removableObject As IRemovableObject = domainFactory.Create(mEvent)
        removableObject.Delete()
    End Sub



End Class
End Namespace

' Deletes the specification named by an event. A domain object factory on the current session
' resolves the event into a domain object, which is deleted through IRemovableObject.
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.EventManager.DomainModel.Interfaces
Imports LorriVio.Logger

Namespace EventHandler
Public Class DeleteSpecificationEventHandler
    Inherits BusinessLayer.EF.Base.SessionObject
    Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler
    Private mEvent As EventData
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(DeleteSpecificationEventHandler))


    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aEvent As EventData)
        MyBase.New(aSession)
        mEvent = aEvent

        sLogger.Info("DeleteSpecificationEventHandler instance created.")
    End Sub

    Public Overridable Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process
        sLogger.Info("DeleteSpecificationEventHandler: processing started.")
        Dim domainFactory As New DomainObjectFactory(Session)

        ' The factory's result for this event has to support IRemovableObject, because Delete is
        ' invoked on it directly without any check.
        Dim removableObject As IRemovableObject = domainFactory.Create(mEvent)
        removableObject.Delete()
    End Sub

End Class
End Namespace

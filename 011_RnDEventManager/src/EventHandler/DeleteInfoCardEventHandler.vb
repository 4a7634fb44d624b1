' Deletes the object an event refers to. The domain object factory, built on the handler's
' session, maps the event to a domain object, which is then deleted through IRemovableObject.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.EventManager.DomainModel.Interfaces

Namespace EventHandler
Public Class DeleteInfoCardEventHandler
    Inherits BusinessLayer.EF.Base.SessionObject
    Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler
    Private mEvent As EventData
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(DeleteInfoCardEventHandler))


    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aEvent As EventData)
        MyBase.New(aSession)
        mEvent = aEvent

        sLogger.Info("DeleteInfoCardEventHandler instance created.")
    End Sub

    Public Overridable Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process
        sLogger.Info("DeleteInfoCardEventHandler: processing started.")
        Dim domainFactory As New DomainObjectFactory(Session)

        ' Whatever the factory builds for this event must support IRemovableObject, because Delete
        ' is called on it directly with no check or logging afterwards.
        Dim removableObject As IRemovableObject = domainFactory.Create(mEvent)
        removableObject.Delete()
    End Sub

End Class
End Namespace

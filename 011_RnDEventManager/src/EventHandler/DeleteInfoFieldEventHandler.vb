' Deletes the info field an event points at. The domain object factory on the handler's session
' maps the event to a domain object, which is removed through IRemovableObject.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.EventManager.DomainModel.Interfaces

Namespace EventHandler
Public Class DeleteInfoFieldEventHandler
    Inherits BusinessLayer.EF.Base.SessionObject
    Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler
    Private mEvent As EventData
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(DeleteInfoFieldEventHandler))


    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aEvent As EventData)
        MyBase.New(aSession)
        mEvent = aEvent

        sLogger.Info("DeleteInfoFieldEventHandler instance created.")
    End Sub

    Public Overridable Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process
        sLogger.Info("DeleteInfoFieldEventHandler: processing started.")
        Dim domainFactory As New DomainObjectFactory(Session)


        ' The object created for this event must implement IRemovableObject; Delete is called on
        ' it right away, and no end-of-processing message is logged.
        Dim infoFieldObject As IRemovableObject = domainFactory.Create(mEvent)
        infoFieldObject.Delete()
    End Sub



End Class
End Namespace

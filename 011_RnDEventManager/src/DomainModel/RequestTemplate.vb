' Wraps a request template record and, whenever its lifecycle status changes, marks the record
' with the lifecycle description and inserts a creation event into the session's event tree.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.Utils
Imports RnD.Model.EF

Namespace DomainModel
    Public Class RequestTemplate
        Inherits GenericDomainObject(Of Model.EF.RndvRt)

        Public Sub New(aSession As ISession(Of RnDConnection), aRequestTemplate As RndvRt)
            MyBase.New(aSession, aRequestTemplate)
        End Sub

        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As LifecycleManagement.EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(entity, EnumExtensions.GetDescription(What.Lifecycle))
            ' EventType.RequestTemplate_Created is sent for every status change, whatever the new
            ' status is, and the event is tagged with the configured event manager name.
            Session.EventTree.Insert(Session, EventFactory.Create(entity, EventType.RequestTemplate_Created, Configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub
  End Class
End Namespace

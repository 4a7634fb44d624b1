' Wraps a document entity so that, when the lifecycle wrapper reports a status change, the entity
' is tagged as a status change and a document-status-changed event built by the shared
' EventFactory is inserted into the session's event tree.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.EventManager.Configuration

Namespace DomainModel

    Public Class Document
        Inherits GenericDomainObject(Of RndvDc)


        Public Sub New(aSession As ISession(Of RnDConnection), aDocument As RndvDc)
            MyBase.New(aSession, aDocument)
        End Sub

        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As LifecycleManagement.EntityStatusChangedEventArgs)
            ' Entity here is the typed property from GenericDomainObject, so the raw document is
            ' tagged, not the lifecycle wrapper.
            Utils.Utils.SetWhatProperty(Entity, What.STATUS_CHANGED.GetDescription())
            Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.DOCUMENT_STATUS_CHANGED, configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub
    End Class

End Namespace

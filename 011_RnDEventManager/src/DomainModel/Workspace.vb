' Wraps a workspace entity so that a status change tags the entity as a status change and inserts
' a workspace-status-changed event, named with the configured event manager, into the session's
' event tree.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.EventManager.Utils
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.EventManager.Configuration
Namespace DomainModel

    Public Class Workspace
        Inherits GenericDomainObject(Of RndvWp)


        Public Sub New(aSession As ISession(Of RnDConnection), aWorkspace As RndvWp)
            MyBase.New(aSession, aWorkspace)
        End Sub

        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As LifecycleManagement.EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(Entity, What.STATUS_CHANGED.GetDescription())
            Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.WorkspaceStatusChanged, configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub

    End Class

End Namespace

' Wraps a worksheet type entity so that, when its status changes, the entity is tagged as a status
' change and a worksheet-type-status-changed event is inserted into the session's event tree.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.EventManager.Utils
Imports System.Data.Services
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.EventManager.Configuration
Imports RnD.Customizations.Interfaces
Imports RnD.Common
Imports ptr = RnD.EventManager.ParameterNameResolver


Namespace DomainModel

    Public Class WorksheetType
        Inherits GenericDomainObject(Of RndvWt)

        Public Sub New(aSession As ISession(Of RnDConnection), aWorksheetType As RndvWt)
            MyBase.New(aSession, aWorksheetType)
        End Sub

        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As LifecycleManagement.EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(Entity, What.STATUS_CHANGED.GetDescription())
            ' The event is built from the raw worksheet type, with the event manager name taken
            ' from the shared configuration instance.
            Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.WorksheetTypeStatusChanged, configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub

    End Class

End Namespace

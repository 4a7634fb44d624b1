' Wraps a user entity (RndvUs) as a domain object whose only added behavior is the status-change
' handler. The handler sets the entity's what property to the NotSet description and then queues a
' UserActivated event, named with the configured event manager, in the session's event tree.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SaveHooks
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Model.EF

Namespace DomainModel
  Public Class User
    Inherits GenericDomainObject(Of RndvUs)

#Region " Constructors "

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aUser As RndvUs)
      MyBase.New(aSession, aUser)
    End Sub

#End Region

#Region " Protected Methods "

    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.UserActivated, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

#End Region

  End Class

End Namespace

' Wraps a scheduler template entity (RndvScht) as a domain object. It adds a history helper that
' is created on first use, and a status-change handler that writes to the entity and then queues a
' SchedulerTemplateActivated event in the session's event tree.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SaveHooks
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.DomainModel.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Model.EF
Imports RnD.Common.Enums

Namespace DomainModel
  Public Class SchedulerTemplate
    Inherits GenericDomainObject(Of RndvScht)

#Region " Private Fields "

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(SchedulerTemplate))

    Private mHistory As History.History

#End Region

#Region " Constructors "

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aSchedulerTemplate As RndvScht)
      MyBase.New(aSession, aSchedulerTemplate)
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Created on first read and reused afterwards, so all callers of this instance share one
    ''' History bound to the same session.
    ''' </summary>
    Public ReadOnly Property HistoryObject As History.History
      Get
        If mHistory Is Nothing Then
          mHistory = New History.History(Session)
        End If

        Return mHistory
      End Get
    End Property
#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' The what property is set to the NotSet description before the event is built. The queued
    ''' event carries only the entity, the event type and the configured event manager name, with no
    ''' status parameters.
    ''' </summary>
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.SchedulerTemplateActivated, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

#End Region

  End Class

End Namespace

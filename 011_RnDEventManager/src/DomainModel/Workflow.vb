' Wraps a workflow entity (RndvWf) with a cached list of WorkflowInfoCard wrappers and a
' status-change handler. Unlike the other activation handlers, the event this one queues carries
' the previous and current status as named parameters.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SaveHooks
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.DomainModel.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Model.EF
Imports System.Collections.Generic
Imports System.Linq

Namespace DomainModel
  Public Class Workflow
    Inherits GenericDomainObject(Of RndvWf)

#Region " Private Fields "

    Private mInfoCards As List(Of WorkflowInfoCard)
#End Region

#Region " Constructors "

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aWorkflow As RndvWf)
      MyBase.New(aSession, aWorkflow)
    End Sub

#End Region

#Region " Public Properties "
    ''' <summary>
    ''' Built once from RndvWfIcs and then cached. Later changes to that collection do not appear
    ''' here.
    ''' </summary>
    Public ReadOnly Property InfoCards As List(Of WorkflowInfoCard)
      Get
        If mInfoCards Is Nothing Then
          mInfoCards = Entity.RndvWfIcs.ToList().Select(Function(aWfIc) New WorkflowInfoCard(Session, aWfIc)).ToList()
        End If

        Return mInfoCards
      End Get
    End Property
#End Region

#Region " Protected Methods "

    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      ' For a change from status A to status B, the array holds two pairs in order:
      ' PreviousStatus=A, then CurrentStatus=B, both taken straight from the event arguments. The
      ' event type is WorkflowChangeStatus whatever the two values are.
      Dim lParameters As New List(Of CustomKeyValuePair(Of String, Object)) From {
        New CustomKeyValuePair(Of String, Object) With {.Key = "PreviousStatus", .Value = aEventArgs.PreviousStatus},
        New CustomKeyValuePair(Of String, Object) With {.Key = "CurrentStatus", .Value = aEventArgs.CurrentStatus}
      }
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.WorkflowChangeStatus, EventManagerConfiguration.Instance.EventManagerName, lParameters.ToArray()))
    End Sub

#End Region

  End Class

End Namespace

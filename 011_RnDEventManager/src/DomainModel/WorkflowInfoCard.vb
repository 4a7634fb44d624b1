' Wraps a workflow info card entity (RndvWfIc) with links to its info fields, its parent workflow
' and a history helper. Each is created once per instance and then reused. A status change sets
' the entity's what property to the NotSet description and queues a WorkflowInfoCardActivated
' event in the session's event tree.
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
Imports System.Collections.Generic
Imports System.Linq

Namespace DomainModel
  Public Class WorkflowInfoCard
    Inherits GenericDomainObject(Of RndvWfIc)

#Region " Private Fields "

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(WorkflowInfoCard))

    Private mInfoFields As List(Of WorkflowInfoField)
    Private mWorkflow As Workflow
    Private mHistory As History.History

#End Region

#Region " Constructors "

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aWorkflowInfoCard As RndvWfIc)
      MyBase.New(aSession, aWorkflowInfoCard)
    End Sub

#End Region

#Region " Public Properties "
    ''' <summary>
    ''' A snapshot of RndvWfIis taken on first access. Fields added to the entity afterwards are not
    ''' included.
    ''' </summary>
    Public ReadOnly Property InfoFields As List(Of WorkflowInfoField)
      Get
        If mInfoFields Is Nothing Then
          mInfoFields = Entity.RndvWfIis.ToList().Select(Function(aWfIi) New WorkflowInfoField(Session, aWfIi)).ToList()
        End If

        Return mInfoFields
      End Get
    End Property

    Public ReadOnly Property History As History.History
      Get
        If mHistory Is Nothing Then
          mHistory = New History.History(Session)
        End If

        Return mHistory
      End Get
    End Property

    ''' <summary>
    ''' Wraps Entity.RndvWf in a new Workflow. Its InfoCards list therefore builds fresh
    ''' WorkflowInfoCard objects rather than returning this instance.
    ''' </summary>
    Public ReadOnly Property Workflow As Workflow
      Get
        If mWorkflow Is Nothing Then
          mWorkflow = New Workflow(Session, Entity.RndvWf)
        End If

        Return mWorkflow
      End Get
    End Property

#End Region

#Region " Protected Methods "

    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.WorkflowInfoCardActivated, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

#End Region


  End Class

End Namespace

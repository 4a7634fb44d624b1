' Wraps a workflow info field entity (RndvWfIi) with a parent info card and a history helper, both
' built on first use. Unlike its sibling classes, it queues no event when its status changes.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SaveHooks
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Model.EF

Namespace DomainModel
  Public Class WorkflowInfoField
    Inherits GenericDomainObject(Of RndvWfIi)

#Region " Private Fields "

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(WorkflowInfoField))

    Private mInfoCard As WorkflowInfoCard
    Private mHistory As History.History

#End Region

#Region " Constructors "

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aWorkflowInfoField As RndvWfIi)
      MyBase.New(aSession, aWorkflowInfoField)
    End Sub

#End Region

#Region " Public Properties "

    Public ReadOnly Property HistoryObject As History.History
      Get
        If mHistory Is Nothing Then
          mHistory = New History.History(Session)
        End If

        Return mHistory
      End Get
    End Property

    ''' <summary>
    ''' Creates a new WorkflowInfoCard from Entity.RndvWfIc on first access. This is separate from
    ''' any card whose InfoFields list holds this field.
    ''' </summary>
    Public ReadOnly Property InfoCard As WorkflowInfoCard
      Get
        If mInfoCard Is Nothing Then
          mInfoCard = New WorkflowInfoCard(Session, Entity.RndvWfIc)
        End If

        Return mInfoCard
      End Get
    End Property

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' A status change only calls DisableHistory on the entity. No what value is set and nothing is
    ''' inserted into the event tree.
    ''' </summary>
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.DisableHistory(Entity)
    End Sub

#End Region

  End Class

End Namespace

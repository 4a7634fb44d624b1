' Wraps a scheduler event info card record and lets callers reach its info fields and its owning
' scheduler event, each wrapped on first access and then cached. A history helper for the session
' is likewise created lazily. On a lifecycle status change the record is marked and an
' info-card-created event is inserted into the session's event tree. Callers can switch client
' notification on or off through SetNofifyClient, and it starts on.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.EventManager.DomainModel.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.Common.Enums
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.Utils
Imports RnD.Model.EF

Namespace DomainModel
    Public Class SchedulerEventInfoCard
        Inherits GenericDomainObject(Of RndvSchEvIc)
        Implements INotifyClient

        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(SchedulerEventInfoCard))
        Private mNotifyClient As Boolean = True
        Private mChildren As List(Of SchedulerEventInfoField)
        Private mParent As SchedulerEvent
        Private mHistory As BusinessLayer.EF.History.History

        Public Sub New(aSession As ISession(Of RnDConnection), aRequestInfoCard As RndvSchEvIc)
            MyBase.New(aSession, aRequestInfoCard)
        End Sub


        Public ReadOnly Property InfoFields As List(Of SchedulerEventInfoField)
            Get
                If (mChildren Is Nothing) Then
                    ' Each RndvSchEvIis record becomes one SchedulerEventInfoField sharing this
                    ' session, and the list stays fixed after the first read.
                    mChildren = (From x In Entity.RndvSchEvIis.ToList() Select New SchedulerEventInfoField(Session, x)).ToList()
                End If
                Return mChildren
            End Get
        End Property

        Public ReadOnly Property SchedulerEvent As SchedulerEvent
            Get
                ' This builds a fresh SchedulerEvent wrapper rather than reusing the instance
                ' whose InfoCards produced this card, so the caches on the two wrappers are
                ' independent.
                If mParent Is Nothing Then
                    mParent = New SchedulerEvent(Session, Entity.RndvSchEv)
                End If
                Return mParent
            End Get
        End Property


        Public ReadOnly Property History As BusinessLayer.EF.History.History
            Get
                If mHistory Is Nothing Then
                    mHistory = New BusinessLayer.EF.History.History(Session)
                End If
                Return mHistory
            End Get
        End Property

        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(entity, EnumExtensions.GetDescription(What.Lifecycle))
            Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.SchedulerEventInfoCardCreated, Configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub

        Public Sub SetNofifyClient(value As Boolean) Implements INotifyClient.SetNofifyClient
            mNotifyClient = value
        End Sub
    End Class
End Namespace

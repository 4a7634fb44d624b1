' Wraps a scheduler event record and removes it together with its recurring occurrences, writing a
' history entry on the owning scheduler for each removal. Delete collects the occurrences, then
' DeleteEvent handles one record at a time: remove the record, add history, save, remove its
' access rights, save again. The deletion helper, the history helper and the wrapped info cards
' are created lazily and cached per instance. Lifecycle status changes mark the record and queue a
' scheduler-event-created event.
Imports LorriVio.Logger
Imports RnD.EventManager.DomainModel.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports RnD.BusinessLayer.EF.Interfaces
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.Utils
Imports RnD.Common
Imports RnD.Model.EF

Namespace DomainModel
    Public Class SchedulerEvent
        Inherits GenericDomainObject(Of RndvSchEv)
        Implements IRemovableObject

        Private ReadOnly Shared sLogger As ILog = LogManager.GetLogger(GetType(SchedulerEvent))
        Private mHistory As BusinessLayer.EF.History.History
        Private Property mSchedulerEventInfoCards As List(Of SchedulerEventInfoCard)


        Private mDeleteSchedulerEventUtils As DeleteSchedulerEventUtils


        Public Sub New(aSession As ISession(Of RnDConnection), aSchEv As RndvSchEv)
            MyBase.New(aSession, aSchEv)
        End Sub


        ''' <summary>
        ''' Occurrences are the events whose RECURRENCE_ID equals this event's EV. The query is
        ''' materialised with ToList before any deletion, so the loop never reads a set it is
        ''' changing, and the selected event is deleted last. With no occurrences, only the selected
        ''' event is removed.
        ''' </summary>
        Public Sub Delete() Implements IRemovableObject.Delete
            For Each lSchEvent In (From x In Session.Context.RndvSchEv Where x.RECURRENCE_ID = entity.EV).ToList
                DeleteEvent(lSchEvent)
            Next
            'Delete selected sheduler event
            DeleteEvent(entity)
        End Sub

        ''' <summary>
        ''' Each call saves on its own, so if a later event fails, events already handled in the
        ''' same Delete stay removed. The scheduler lookup uses FirstOrDefault, so Nothing is passed
        ''' to AddHistoryToEntity when no scheduler matches SCH.
        ''' </summary>
        Private Sub DeleteEvent(lSchedulerEvent As RndvSchEv)
            DeleteSchedulerEventUtils.DeleteSchedulerEvent(lSchedulerEvent)
            HistoryObject.AddHistoryToEntity((From x In Session.Context.RndvSch Where x.SCH = lSchedulerEvent.SCH).FirstOrDefault(), EnumExtensions.GetDescription(What.SchedulerEvent), $"Scheduler Event with Title:'{lSchedulerEvent.TITLE}' has been removed.", "SchedulerEventRemoved")

            Try
                'Save the deleted scheduler event
                sLogger.Info($"Deleting SchedulerEvent infocard and infofields")
                Session.Context.SaveChanges()

                'delete scheduler event access rights
                DeleteSchedulerEventUtils.DeleteSchedulerEventAccessRights(lSchedulerEvent)
                sLogger.Info($"Deleting SchedulerEvent, infocard and infofield access rights")

                'Save the deleted scheduler event access rights
                Session.Context.SaveChanges()
            Catch ex As Exception
                ' Only failures raised inside the Try reach here. They are logged, reported to the
                ' user's browser as an error notification, and rethrown unchanged to the caller.
                sLogger.Info("Deleting SchedulerEvent failed.")

                Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, RnD.Messages.Interfaces.Data.NotificationType.Error, New NotificationMessage() With {.Message = "notifiers.SpecificationInfoCardDeleteFailed"})
                Throw
            End Try
        End Sub

        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(entity, EnumExtensions.GetDescription(What.Lifecycle))
            Session.EventTree.Insert(Session, EventFactory.Create(entity, EventType.SchedulerEvent_Created, Configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub

        Private ReadOnly Property DeleteSchedulerEventUtils As DeleteSchedulerEventUtils
            Get
                If mDeleteSchedulerEventUtils Is Nothing Then
                    mDeleteSchedulerEventUtils = New DeleteSchedulerEventUtils(Session)
                End If
                Return mDeleteSchedulerEventUtils
            End Get
        End Property

        Public ReadOnly Property InfoCards As List(Of SchedulerEventInfoCard)
            Get
                If (mSchedulerEventInfoCards Is Nothing) Then
                    ' Each card record is wrapped once and the list is then reused, so later
                    ' changes to Entity.RndvSchEvIc do not show up here.
                    mSchedulerEventInfoCards = (From x In Entity.RndvSchEvIc.ToList() Select New SchedulerEventInfoCard(Session, x)).ToList()
                End If
                Return mSchedulerEventInfoCards
            End Get
        End Property

        Public ReadOnly Property HistoryObject As BusinessLayer.EF.History.History
            Get
                If mHistory Is Nothing Then
                    mHistory = New BusinessLayer.EF.History.History(Session)
                End If
                Return mHistory
            End Get
        End Property

    End Class
End Namespace

' Wraps a scheduler record and offers a history helper bound to the same session. On each
' lifecycle status change it marks the record with the lifecycle description and inserts a
' scheduler-created event, tagged with the configured event manager name, into the session's event
' tree.
Imports LorriVio.Logger
Imports RnD.EventManager.LifecycleManagement
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.Utils
Imports RnD.EventManager.Utils.Utils
Imports RnD.Common
Imports RnD.Model.EF

Namespace DomainModel
    Public Class Scheduler
        Inherits GenericDomainObject(Of RndvSch)


        Private ReadOnly Shared sLogger As ILog = LogManager.GetLogger(GetType(Scheduler))
        Private mHistory As BusinessLayer.EF.History.History

        Public Sub New(aSession As ISession(Of RnDConnection), aScheduler As RndvSch)
            MyBase.New(aSession, aScheduler)
        End Sub

        ''' <summary>
        ''' The helper is built on first read and then reused, so every history entry added through
        ''' this instance goes through one History object tied to the session.
        ''' </summary>
        Public ReadOnly Property HistoryObject As BusinessLayer.EF.History.History
            Get
                If mHistory Is Nothing Then
                    mHistory = New BusinessLayer.EF.History.History(Session)
                End If
                Return mHistory
            End Get
        End Property

        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(entity, EnumExtensions.GetDescription(What.Lifecycle))
            Session.EventTree.Insert(Session, EventFactory.Create(entity, EventType.Scheduler_Created, Configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub

    End Class
End Namespace

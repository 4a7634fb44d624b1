' Wraps a single scheduler event info field record and gives lazy access to a history helper and
' to its parent info card. Unlike the card and event wrappers, its lifecycle handler inserts no
' event and only turns history off for the record.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Model.EF

Namespace DomainModel
    Public Class SchedulerEventInfoField
        Inherits GenericDomainObject(Of RndvSchEvIi)

        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(SchedulerEventInfoField))
        Private mInfoCard As SchedulerEventInfoCard
        Private mHistory As BusinessLayer.EF.History.History

        Public Sub New(aSession As ISession(Of RnDConnection), aSchedulerEventInfoField As RndvSchEvIi)
            MyBase.New(aSession, aSchedulerEventInfoField)
        End Sub

        Public ReadOnly Property HistoryObject As BusinessLayer.EF.History.History
            Get
                If mHistory Is Nothing Then
                    mHistory = New BusinessLayer.EF.History.History(Session)
                End If
                Return mHistory
            End Get
        End Property

        Public ReadOnly Property InfoCard As SchedulerEventInfoCard
            Get
                If mInfoCard Is Nothing Then
                    ' Wraps the parent card record in a new SchedulerEventInfoCard, separate from
                    ' any card wrapper whose InfoFields list holds this field.
                    mInfoCard = New SchedulerEventInfoCard(Session, Me.Entity.RndvSchEvIc)
                End If
                Return mInfoCard
            End Get
        End Property

        Protected Overrides Sub OnStatusChanged(ByVal aSender As Object, ByVal aEventArgs As EntityStatusChangedEventArgs)
            Utils.Utils.DisableHistory(entity)
        End Sub
    End Class

End Namespace

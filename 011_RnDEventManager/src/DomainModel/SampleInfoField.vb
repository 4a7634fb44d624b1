Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports RnD.Model.EF

Namespace DomainModel
  ''' <summary>
  ''' Domain object for a sample info field; a status change queues no event.
  ''' </summary>
  Public Class SampleInfoField
    Inherits GenericDomainObject(Of RndvScIi)

    ''' <summary>
    ''' Shared per-class logger, created once for every SampleInfoField instance.
    ''' </summary>
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(SampleInfoField))

    ''' <summary>
    ''' Set on the first read of InfoCard and kept for the lifetime of this object.
    ''' </summary>
    Private mInfoCard As SampleInfoCard
    Private mHistory As History.History

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aSampleInfoField As RndvScIi)
      MyBase.New(aSession, aSampleInfoField)
    End Sub

    ''' <summary>
    ''' Built on first access and then reused; it works through the same session as this field.
    ''' </summary>
    Public ReadOnly Property HistoryObject As History.History
      Get
        If mHistory Is Nothing Then
          mHistory = New History.History(Session)
        End If

        Return mHistory
      End Get
    End Property

    Public ReadOnly Property InfoCard As SampleInfoCard
      Get
        If mInfoCard Is Nothing Then
          ' Wraps the navigation row in a new SampleInfoCard, so this is a separate object from
          ' any card whose InfoFields list created this field, and the two keep separate caches.
          mInfoCard = New SampleInfoCard(Session, Entity.RndvScIc)
        End If

        Return mInfoCard
      End Get
    End Property

    ''' <summary>
    ''' A status change only disables history for this entity.
    ''' </summary>
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      ' Overrides the card-style behaviour: no What reset and no event is queued, and only history
      ' recording for this row is affected.
      Utils.Utils.DisableHistory(Entity)
    End Sub

  End Class

End Namespace

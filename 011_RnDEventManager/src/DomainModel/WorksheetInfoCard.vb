Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.LifecycleManagement
Imports RnD.Model.EF

Namespace DomainModel
  ''' <summary>
  ''' Domain object for a worksheet info card, with cached access to its fields, its parent
  ''' worksheet and history.
  ''' </summary>
  Public Class WorksheetInfoCard
    Inherits GenericDomainObject(Of RndvWsIc)

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(WorksheetInfoCard))

    Private mInfoFields As List(Of WorksheetInfoField)
    Private mWorksheet As Worksheet
    Private mHistory As History.History

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aWorksheetInfoCard As RndvWsIc)
      MyBase.New(aSession, aWorksheetInfoCard)
    End Sub

    Public ReadOnly Property InfoFields As List(Of WorksheetInfoField)
      Get
        If mInfoFields Is Nothing Then
          ' Loaded once and cached; later changes to RndvWsIi are not seen.
          mInfoFields = Entity.RndvWsIi.ToList().Select(Function(aIi) New WorksheetInfoField(Session, aIi)).ToList()
        End If

        Return mInfoFields
      End Get
    End Property

    Public ReadOnly Property Worksheet As Worksheet
      Get
        If mWorksheet Is Nothing Then
          mWorksheet = New Worksheet(Session, Entity.RndvWs)
        End If

        Return mWorksheet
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
    ''' Every status change resets What and queues WorksheetInfoCardStatusChanged.
    ''' </summary>
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.WorksheetInfoCardStatusChanged, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

  End Class

End Namespace

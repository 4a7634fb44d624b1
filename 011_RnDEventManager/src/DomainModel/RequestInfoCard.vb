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
  ''' Domain object for a request info card, with cached access to its fields, its parent
  ''' request and history.
  ''' </summary>
  Public Class RequestInfoCard
    Inherits GenericDomainObject(Of RndvRqIc)

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(RequestInfoCard))

    Private mInfoFields As List(Of RequestInfoField)
    Private mRequest As Request
    Private mHistory As History.History

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aRequestInfoCard As RndvRqIc)
      MyBase.New(aSession, aRequestInfoCard)
    End Sub

    Public ReadOnly Property InfoFields As List(Of RequestInfoField)
      Get
        If mInfoFields Is Nothing Then
          ' Loaded once and cached; later changes to RndvRqIi are not seen.
          mInfoFields = Entity.RndvRqIi.ToList().Select(Function(aIi) New RequestInfoField(Session, aIi)).ToList()
        End If

        Return mInfoFields
      End Get
    End Property

    Public ReadOnly Property Request As Request
      Get
        If mRequest Is Nothing Then
          mRequest = New Request(Session, Entity.RndvRq)
        End If

        Return mRequest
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
    ''' Every status change resets What and queues RequestInfoCardStatusChanged.
    ''' </summary>
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.RequestInfoCardStatusChanged, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

  End Class

End Namespace

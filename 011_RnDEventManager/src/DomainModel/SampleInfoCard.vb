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
  ''' Domain object for a sample info card, with cached access to its fields, its parent
  ''' sample and history.
  ''' </summary>
  Public Class SampleInfoCard
    Inherits GenericDomainObject(Of RndvScIc)

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(SampleInfoCard))

    Private mInfoFields As List(Of SampleInfoField)
    Private mSample As Sample
    Private mHistory As History.History

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aSampleInfoCard As RndvScIc)
      MyBase.New(aSession, aSampleInfoCard)
    End Sub

    Public ReadOnly Property InfoFields As List(Of SampleInfoField)
      Get
        If mInfoFields Is Nothing Then
          ' Loaded once and cached; later changes to RndvScIis are not seen.
          mInfoFields = Entity.RndvScIis.ToList().Select(Function(aIi) New SampleInfoField(Session, aIi)).ToList()
        End If

        Return mInfoFields
      End Get
    End Property

    Public ReadOnly Property Sample As Sample
      Get
        If mSample Is Nothing Then
          mSample = New Sample(Session, Entity.RndvSc)
        End If

        Return mSample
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
    ''' Every status change resets What and queues SampleInfoCardStatusChanged.
    ''' </summary>
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.SampleInfoCardStatusChanged, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

  End Class

End Namespace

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
  ''' Domain object for an enquiry info card, with cached access to its fields, its parent
  ''' enquiry and history.
  ''' </summary>
  Public Class EnquiryInfoCard
    Inherits GenericDomainObject(Of RndvEnIc)

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(EnquiryInfoCard))

    Private mInfoFields As List(Of EnquiryInfoField)
    Private mEnquiry As Enquiry
    Private mHistory As History.History

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEnquiryInfoCard As RndvEnIc)
      MyBase.New(aSession, aEnquiryInfoCard)
    End Sub

    Public ReadOnly Property InfoFields As List(Of EnquiryInfoField)
      Get
        If mInfoFields Is Nothing Then
          ' Loaded once and cached; later changes to RndvEnIi are not seen.
          mInfoFields = Entity.RndvEnIi.ToList().Select(Function(aIi) New EnquiryInfoField(Session, aIi)).ToList()
        End If

        Return mInfoFields
      End Get
    End Property

    Public ReadOnly Property Enquiry As Enquiry
      Get
        If mEnquiry Is Nothing Then
          mEnquiry = New Enquiry(Session, Entity.RndvEn)
        End If

        Return mEnquiry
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
    ''' Every status change resets What and queues EnquiryInfoCardStatusChanged.
    ''' </summary>
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.EnquiryInfoCardStatusChanged, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

  End Class

End Namespace

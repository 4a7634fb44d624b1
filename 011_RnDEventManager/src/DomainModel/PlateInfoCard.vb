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
  ''' Domain object for a plate info card, with cached access to its fields, its parent
  ''' plate and history.
  ''' </summary>
  Public Class PlateInfoCard
    Inherits GenericDomainObject(Of RndvPlIc)

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(PlateInfoCard))

    Private mInfoFields As List(Of PlateInfoField)
    Private mPlate As Plate
    Private mHistory As History.History

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aPlateInfoCard As RndvPlIc)
      MyBase.New(aSession, aPlateInfoCard)
    End Sub

    Public ReadOnly Property InfoFields As List(Of PlateInfoField)
      Get
        If mInfoFields Is Nothing Then
          ' Loaded once and cached; later changes to RndvPlIi are not seen.
          mInfoFields = Entity.RndvPlIi.ToList().Select(Function(aIi) New PlateInfoField(Session, aIi)).ToList()
        End If

        Return mInfoFields
      End Get
    End Property

    Public ReadOnly Property Plate As Plate
      Get
        If mPlate Is Nothing Then
          mPlate = New Plate(Session, Entity.RndvPl)
        End If

        Return mPlate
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
    ''' Every status change resets What and queues PlateInfoCardStatusChanged.
    ''' </summary>
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.NotSet.GetDescription())
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.PlateInfoCardStatusChanged, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

  End Class

End Namespace

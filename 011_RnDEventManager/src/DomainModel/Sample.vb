' Wraps a sample entity identified by its SC and builds domain objects for its parameter groups,
' info cards, requests and worksheets. Each collection is built on first read and cached in its
' field. When the sample's status changes, it stamps the entity with the sample-change description
' and inserts an entity-status-change event into the session's event tree.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Model.EF
Imports RnD.EventManager.Configuration

Namespace DomainModel

  ''' <summary>
  ''' lightweight projection of the RNDV_SC entity with the SC as the unique identifier
  ''' </summary>
  Public Class Sample : Inherits GenericDomainObject(Of RndvSc)

    Private mParameterGroups As List(Of ParameterGroup)

    Private mInfoCards As List(Of SampleInfoCard)

    ''' <summary>
    ''' Requests that query this Sample. If Available, use the Request itself instead. 
    ''' </summary>
    Private mRequests As List(Of Request)

    Private mWorksheets As List(Of Worksheet)

#Region "Ctors"

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aSample As RndvSc)
      MyBase.New(aSession, aSample)
    End Sub

#End Region

#Region "Props"

    Public ReadOnly Property ParameterGroups As List(Of ParameterGroup)
      Get
        If mParameterGroups Is Nothing Then
          ' The navigation collection is copied with ToList before wrapping. Because the result is
          ' cached, entities added to RndvScPg later do not show up in this list.
          mParameterGroups = (From lScPg In Me.Entity.RndvScPg.ToList Select New ParameterGroup(Session, lScPg)).ToList
        End If
        Return mParameterGroups
      End Get
    End Property

    Public ReadOnly Property InfoCards As List(Of SampleInfoCard)
      Get
        If mInfoCards Is Nothing Then
          mInfoCards = (From lScIc In Me.Entity.RndvScIcs.ToList Select New SampleInfoCard(Session, lScIc)).ToList
        End If
        Return mInfoCards
      End Get
    End Property

    Public Overridable ReadOnly Property Requests As List(Of Request)
      Get
        If mRequests Is Nothing Then
          ' Queries the request-sample link table by SC through the session context rather than a
          ' navigation property. Each matching link row yields its own new Request wrapper.
          mRequests = (From lRqSc In Session.Context.RndvRqSc.Where(Function(aRqSc) aRqSc.SC = Me.Entity.SC).ToList Select New Request(Session, lRqSc.RndvRq)).ToList
        End If
        Return mRequests
      End Get
    End Property

    Public Overridable ReadOnly Property Worksheets As List(Of Worksheet)
      Get
        If mWorksheets Is Nothing Then
          mWorksheets = (From lWsSc In Session.Context.RndvWsSc.Where(Function(aWsSc) aWsSc.SC = Me.Entity.SC).ToList Select New Worksheet(Session, lWsSc.RndvWs)).ToList
        End If
        Return mWorksheets
      End Get
    End Property

#End Region

#Region "overrides"

    Protected Overrides Sub OnStatusChanged(ByVal aSender As Object, ByVal aEventArgs As LifecycleManagement.EntityStatusChangedEventArgs)
      Utils.Utils.SetWhatProperty(Entity, What.SampleChange.GetDescription)
      ' The What property is set before EventFactory.Create receives the entity, so the event is
      ' built after the stamp is applied. The event is tagged with the configured event manager
      ' name.
      Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.ENTITY_STATUS_CHANGE, EventManagerConfiguration.Instance.EventManagerName))
    End Sub

#End Region


End Class
End Namespace

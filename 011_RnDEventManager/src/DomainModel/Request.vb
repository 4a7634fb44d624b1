' Wraps a request entity and exposes its samples, info cards and parent requests as lists of
' domain objects built from the request's navigation collections. Each list is built on first
' access and cached, so later changes to the underlying collections are not reflected. A status
' change tags the request and inserts a request-status-changed event into the session's event
' tree.
Imports System.Transactions
Imports RnD.EventManager.LifecycleManagement
Imports Newtonsoft.Json
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.EventManager.Utils
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.Base
Imports System.ServiceModel
Imports RnD.EventManager.Configuration
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Messages.Interfaces
Imports RnD.EventManager.Utils.Formatters
Imports RnD.EventManager.Interfaces

Namespace DomainModel

    Public Class Request
        Inherits GenericDomainObject(Of RndvRq)

        Public Sub New(aSession As ISession(Of RnDConnection), aRequest As RndvRq)
            MyBase.New(aSession, aRequest)
        End Sub

        Private mSamples As List(Of RequestSample)
        Public ReadOnly Property Samples() As List(Of RequestSample)
            Get
                If mSamples Is Nothing Then
                    ' Entity is the typed request, so RndvRqSc is reachable; each link becomes a
                    ' new RequestSample sharing this session.
                    mSamples = (From RndvRqSc In Entity.RndvRqSc.ToList() Select New RequestSample(Session, RndvRqSc)).ToList()
                End If
                Return mSamples
            End Get
        End Property

        Private mInfoCards As List(Of RequestInfoCard)
        Public ReadOnly Property InfoCards() As List(Of RequestInfoCard)
            Get
                If mInfoCards Is Nothing Then
                    mInfoCards = (From RndvRqIc In Entity.RndvRqIc.ToList() Select New RequestInfoCard(Session, RndvRqIc)).ToList()
                End If
                Return mInfoCards
            End Get
        End Property

        Private mRequests As List(Of Request)
        Public ReadOnly Property ParentRequests() As List(Of Request)
            Get
                If mRequests Is Nothing Then
                    ' Each link's Request is wrapped in a new Request object, separate from any
                    ' other wrapper of the same entity.
                    mRequests = (From RqRq In Entity.ParentRequests.ToList() Select New Request(Session, RqRq.Request)).ToList()
                End If
                Return mRequests
            End Get
        End Property

        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As LifecycleManagement.EntityStatusChangedEventArgs)
            ' The tag is set before the event is created and inserted, the same order as in the
            ' other domain objects.
            Utils.Utils.SetWhatProperty(Entity, What.STATUS_CHANGED.GetDescription())
            Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.RequestStatusChanged, configuration.EventManagerConfiguration.Instance.EventManagerName))
        End Sub

    End Class


End Namespace

' Wraps an enquiry entity as a domain object that exposes its info cards and reacts to status
' changes. On a status change it stamps the entity's What property as a workflow state change,
' then inserts a StateChanged event built from the entity into the session's event tree.
Imports System.ServiceModel
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.DTO
Imports RnD.Common.Enums
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Model.EF

Namespace DomainModel
    Public Class Enquiry
        Inherits GenericDomainObject(Of RndvEn)

        Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEnquiry As RndvEn)
            MyBase.New(aSession, aEnquiry)
        End Sub

        Private mInfoCards As List(Of EnquiryInfoCard)
        Public ReadOnly Property InfoCards As List(Of EnquiryInfoCard)
            Get
                ' Built once on first access from the entity's RndvEnIc collection; later changes
                ' to that collection do not reach the cached list.
                If mInfoCards Is Nothing Then
                    mInfoCards = (From aEnIc As RndvEnIc In Entity.RndvEnIc.ToList
                                  Select New EnquiryInfoCard(Session, aEnIc)).ToList
                End If
                Return mInfoCards
            End Get
        End Property

        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(Entity, Common.Enums.What.WorkflowStateChanged.GetDescription())
            Session.EventTree.Insert(Session,
                EventFactory.Create(Entity, Common.Enums.EventType.StateChanged, EventManagerConfiguration.Instance.EventManagerName))
        End Sub
    End Class
End Namespace

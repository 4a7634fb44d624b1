' Wraps an RndvCm entity as a domain object and reacts to its lifecycle status changes. On each
' change it sets the entity's WHAT text to the lifecycle-promoted description. It then inserts a
' CompetenceLifecyclePromoted event, tagged with the configured event manager name, into the
' session's event tree.
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.EventFactory
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Model.EF

Namespace DomainModel
    ''' <summary>
    ''' Represents a Competence domain object in the Event Manager.
    ''' </summary>
    Public Class Competence
        Inherits GenericDomainObject(Of RndvCm)

#Region "Public"

        ''' <inheritdoc/>
        Public Sub New(aSession As ISession(Of RnDConnection), aCompetence As RndvCm)
            MyBase.New(aSession, aCompetence)
        End Sub
        ''' <inheritdoc/>
        Protected Overrides Sub OnStatusChanged(ByVal aSender As Object, ByVal aEventArgs As EntityStatusChangedEventArgs)
            ' Set first so the WHAT value is already on the entity passed to EventFactory.Create;
            ' non-auditable entities are left unchanged.
            SetWhatProperty(Entity, What.LifeCyclePromoted.GetDescription())

            Session.EventTree.Insert(Session, EventFactory.Create(Entity, EventType.CompetenceLifecyclePromoted, EventManagerConfiguration.Instance.EventManagerName))
        End Sub

#End Region

    End Class
End Namespace

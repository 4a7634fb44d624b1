' Wraps an RndvPl entity as a domain object bound to a session. When the entity's status changes,
' it records a plate-status-changed event, named with the configured event manager name, in the
' session's event tree.
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.Model.EF

Namespace DomainModel
Public Class Plate
    Inherits GenericDomainObject(Of RndvPl)

#Region " Ctor "
    Public Sub New(aSession As ISession(Of RnDConnection), aPlate As RndvPl)
        MyBase.New(aSession, aPlate)
    End Sub
#End Region

#Region " GenericDomainObject Overrides "
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
        ' This runs before EventFactory.Create, so the entity is already tagged when the event is
        ' built from it.
        Utils.SetWhatProperty(Entity, What.Plate.GetDescription)
        Session.EventTree.Insert(Session,
                                 EventFactory.Create(Entity,
                                                     EventType.PlateStatusChanged,
                                                     EventManagerConfiguration.Instance.EventManagerName)
                                )
    End Sub
#End Region

End Class
End Namespace

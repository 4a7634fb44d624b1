' Binds an RndvFr entity to the generic domain-object base and turns each status change into a
' FRAME_DELETED event inserted into the session's event tree.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.EventManager.LifecycleManagement
Imports RnD.EventManager.Utils
Imports RnD.EventManager.Configuration
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Model.EF

Namespace DomainModel

    Public Class Frame
        Inherits GenericDomainObject(Of RndvFr)

#Region "Constructor"

        Public Sub New(aSession As ISession(Of RnDConnection), aFrame As RndvFr)
            MyBase.New(aSession, aFrame)
        End Sub

#End Region

#Region "Protected methods"

        ''' <summary>
        ''' The event type is fixed and does not depend on the new status in aEventArgs. The entity
        ''' is stamped with the EventManager description before the event is built.
        ''' </summary>
        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(Me.Entity, What.EventManager.GetDescription())
            MyBase.Session.EventTree.Insert(MyBase.Session, EventFactory.Create(Me.Entity, EventType.FRAME_DELETED, EventManagerConfiguration.Instance.EventManagerName))
        End Sub

#End Region

    End Class
End Namespace

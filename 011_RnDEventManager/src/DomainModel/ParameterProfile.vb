' Wraps an RndvPp entity in the generic domain-object base. Each status change stamps the entity
' and records a PARAMETERPROFILE_DELETED event in the session's event tree, named after the
' configured event manager.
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


    Public Class ParameterProfile
        Inherits GenericDomainObject(Of RndvPp)

#Region "Constructor"

        Public Sub New(aSession As ISession(Of RnDConnection), aParameterProfile As RndvPp)
            MyBase.New(aSession, aParameterProfile)
        End Sub

#End Region

#Region "Protected methods"

        ''' <summary>
        ''' The What stamp is applied before EventFactory.Create, so the event is built from the
        ''' already stamped entity.
        ''' </summary>
        Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
            Utils.Utils.SetWhatProperty(Me.Entity, What.EventManager.GetDescription())
            MyBase.Session.EventTree.Insert(MyBase.Session, EventFactory.Create(Me.Entity, EventType.PARAMETERPROFILE_DELETED, EventManagerConfiguration.Instance.EventManagerName))
        End Sub

#End Region

    End Class
End Namespace

' Wraps an RndvWs entity as a session-bound domain object and exposes its RndvWsSc rows as
' WorksheetSample objects. When the entity's status changes, it inserts a worksheet-status-changed
' event into the session's event tree.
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
Public Class Worksheet
    Inherits GenericDomainObject(Of RndvWs)

#Region " Members "
    ''' <summary>
    ''' Holds the cached sample wrappers and stays Nothing until Samples is first read.
    ''' </summary>
    Private mSamples As List(Of WorksheetSample)
#End Region

#Region " Ctor "
    Public Sub New(aSession As ISession(Of RnDConnection), aWorksheet As RndvWs)
        MyBase.New(aSession, aWorksheet)
    End Sub
#End Region

#Region " Domain Properties "
    Public ReadOnly Property Samples As List(Of WorksheetSample)
        Get
            ' The list is built once on first access, so later changes to Entity.RndvWsSc do not
            ' appear, and every caller shares and can modify the same list.
            If mSamples Is Nothing Then
                mSamples = (From aWsSc In Entity.RndvWsSc.ToList Select New WorksheetSample(Session, aWsSc)).ToList
            End If

            Return mSamples
        End Get
    End Property
#End Region

#Region " GenericDomainObject Overrides "
    Protected Overrides Sub OnStatusChanged(aSender As Object, aEventArgs As EntityStatusChangedEventArgs)
        Utils.SetWhatProperty(Entity, What.Plate.GetDescription)
        ' The event is created from the tagged entity and inserted through the owning session.
        Session.EventTree.Insert(Session,
                                 EventFactory.Create(Entity,
                                                     EventType.WorksheetStatusChanged,
                                                     EventManagerConfiguration.Instance.EventManagerName)
                                )
    End Sub
#End Region

End Class
End Namespace

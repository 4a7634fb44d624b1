Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.EventManager.DomainModel
Imports RnD.EventManager.LifecycleManagement
Imports RnD.Model.EF
Namespace EventHandler
  ''' <summary>
  ''' Fallback used by the factory for every event type it does not map explicitly. It evaluates the
  ''' lifecycle of the event's object.
  ''' </summary>
  Public Class DefaultEventHandler : Inherits SessionObject : Implements IEventHandler

#Region "Declaration"
    ''' <summary>The event data object.</summary>
    Private ReadOnly mEvent As EventData
    ''' <summary>The logger.</summary>
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(DefaultEventHandler))
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor for DefaultEventHandler.
    ''' </summary>
    ''' <param name="aSession">The session</param>
    ''' <param name="aEvent">Event to be handled.</param>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEvent As EventData)
      MyBase.New(aSession)
      mEvent = aEvent
      sLogger.Info("DefaultEventHandler instance created.")
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Evaluates the lifecycle of the object of the event.
    ''' </summary>
    Public Sub Process() Implements IEventHandler.Process
      Dim lLifecycleManager As New LifecycleManager(Session)
      ' The factory decides which domain object type to build from the event. The lifecycle is
      ' then evaluated against that object and the same event.
      Dim lDomainObject As DomainObjectWithLifecycle = New DomainObjectFactory(Session).Create(mEvent)
      lLifecycleManager.EvaluateLifecycle(lDomainObject, mEvent)
    End Sub
#End Region

  End Class
End Namespace

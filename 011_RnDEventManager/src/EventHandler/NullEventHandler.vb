' Handles the event types that need no processing. The factory routes creation and deletion events
' here, and Process only writes a log line and leaves the event and session untouched.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.Model.EF
Namespace EventHandler
  Public Class NullEventHandler : Inherits SessionObject : Implements IEventHandler

#Region "Declaration"
    ''' <summary>The logger.</summary>
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(NullEventHandler))
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor for NullEventHandler.
    ''' </summary>
    ''' <param name="aSession">The session</param>
    ''' <param name="aEvent">Event to be handled.</param>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEvent As EventData)
      ' The event argument is accepted to match the other handlers' constructors, but it is not
      ' stored because Process never reads it.
      MyBase.New(aSession)
      sLogger.Info("NullEventHandler instance created.")
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Skips the event.
    ''' </summary>
    Public Sub Process() Implements IEventHandler.Process
      sLogger.Info("Skipping event processing.")
    End Sub
#End Region

  End Class
End Namespace

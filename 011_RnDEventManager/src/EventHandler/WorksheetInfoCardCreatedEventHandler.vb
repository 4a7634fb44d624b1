Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.Messages.Interfaces.Data
Imports RnD.Model.EF
Namespace EventHandler
  ''' <summary>
  ''' Handles a new worksheet info card. It does the shared info card work, then asks the user's
  ''' browser to refresh.
  ''' </summary>
  Public Class WorksheetInfoCardCreatedEventHandler : Inherits InfoCardCreatedBaseEventHandler : Implements IEventHandler

#Region "Declaration"
    ''' <summary>The logger.</summary>
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(WorksheetInfoCardCreatedEventHandler))
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor for WorksheetInfoCardCreatedEventHandler.
    ''' </summary>
    ''' <param name="aSession">The session</param>
    ''' <param name="aEvent">Event to be handled.</param>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEvent As EventData)
      MyBase.New(aSession, aEvent)
      sLogger.Info("WorksheetInfoCardCreatedEventHandler instance created.")
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Processes the info card creation and asks the browser to refresh.
    ''' </summary>
    Public Shadows Sub Process() Implements IEventHandler.Process
      ' The base work runs first, so the refresh request goes out only after it finishes. If it
      ' throws, no refresh is sent.
      MyBase.Process()
      sLogger.Info("WorksheetInfoCardCreatedEventHandler: processing started.")
      ' The browser acts on this exact text, so a change here must be matched on the client.
      Dim lMessage = New With {.Message = "forceRefresh"}
      Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, NotificationType.Custom, lMessage)
    End Sub
#End Region

  End Class
End Namespace

' Handles a force-refresh event by sending a Debug notification with the message "forceRefresh".
' The notification is addressed by the session's connection name and browser GUID. The stored
' event data is not read during processing.
Imports Rnd.BusinessLayer.EF.Base
Imports Rnd.BusinessLayer.EF.EventManager
Imports Rnd.BusinessLayer.EF.Interfaces
Imports Rnd.BusinessLayer.Interfaces.EventHandler
Imports Rnd.EventManager.Utils
Imports Rnd.Model.EF
Imports Rnd.Messages.Interfaces

Namespace EventHandler

   Public Class ForceRefreshEventHandler
      Inherits SessionObject
      Implements IEventHandler

      Private mEvent As EventData
      Private Shared ReadOnly sLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(Rnd.EventManager.EventHandler.ForceRefreshEventHandler))

      Public Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection), ByVal aEvent As EventData)
         MyBase.New(aSession)
         mEvent = aEvent
         sLogger.Info("ForceRefreshEventHandler instance created.")
      End Sub

      ''' <summary>
      ''' Overridable, so a derived handler can replace the refresh behaviour.
      ''' </summary>
      Public Overridable Sub Process() Implements IEventHandler.Process
         sLogger.Info("ForceRefreshEventHandler: processing started.")


         ' The payload is an anonymous object whose only member is Message.
         Dim refreshMessage = New With {.Message = "forceRefresh"}
         Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, RnD.Messages.Interfaces.Data.NotificationType.Debug, refreshMessage)

      End Sub

   End Class

End Namespace

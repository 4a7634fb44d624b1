Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.Messages.Interfaces.Data
Imports RnD.Model.EF
Namespace EventHandler
  ''' <summary>
  ''' Only notifies the browser. It evaluates no lifecycle and changes no data.
  ''' </summary>
  Public Class WorksheetMethodAssignedEventHandler : Inherits SessionObject : Implements IEventHandler

#Region "Declaration"
    ''' <summary>The event data object.</summary>
    Private mEvent As EventData
    ''' <summary>The logger.</summary>
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(WorksheetMethodAssignedEventHandler))
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor for WorksheetMethodAssignedEventHandler.
    ''' </summary>
    ''' <param name="aSession">The session</param>
    ''' <param name="aEvent">Event to be handled.</param>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEvent As EventData)
      MyBase.New(aSession)
      mEvent = aEvent
      sLogger.Info("CustomEventHandler instance created.")
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Notifies the browser that a method was assigned to a worksheet.
    ''' </summary>
    Public Sub Process() Implements IEventHandler.Process
      ' The browser side recognises this exact text. The message goes only to the browser of the
      ' current session, identified by BrowserGuid.
      Dim lMessage = New With {.Message = "worksheetMethodAssigned"}
      Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, NotificationType.Custom, lMessage)
    End Sub
#End Region

  End Class
End Namespace

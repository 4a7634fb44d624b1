' Handles a request info card creation. The shared info-card-created processing runs first, then a
' Navigate notification carrying "forceRefresh" is sent to the browser tied to the current
' session.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.EventManager.Utils
Imports RnD.Model.EF
Namespace EventHandler
    Public Class RequestInfoCardCreatedEventHandler
        Inherits InfoCardCreatedBaseEventHandler
        Implements IEventHandler

#Region "Variables"

        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(RequestInfoCardCreatedEventHandler))

#End Region

#Region "Constructors"

        Public Sub New(aSession As ISession(Of RnDConnection),
                       aEvent As EventData)
            MyBase.New(aSession, aEvent)
            sLogger.Info("RequestInfoCardCreatedEventHandler instance created.")
        End Sub

#End Region

#Region "Methods"
        ''' <summary>
        ''' Declared Overloads, so it hides the base Process with the same signature. Calls made
        ''' through IEventHandler reach this version.
        ''' </summary>
        Overloads Sub Process() Implements IEventHandler.Process
            ' The base processing completes before the refresh is sent. Because of this order, the
            ' "processing started" log entry appears after the base work.
            MyBase.Process()
            sLogger.Info("RequestInfoCardCreatedEventHandler: processing started.")
            ' The notification is addressed by the session's connection name and browser GUID. The
            ' payload is an anonymous object with a single Message property.
            Utils.Utils.SendMessage(MyBase.Session.ConnectionName, MyBase.Session.BrowserGuid, Messages.Interfaces.Data.NotificationType.Navigate, New With {.Message = "forceRefresh"})
        End Sub

#End Region
    End Class
End Namespace

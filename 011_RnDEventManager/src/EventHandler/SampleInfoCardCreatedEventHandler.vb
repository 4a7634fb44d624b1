Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.EventManager.Utils
Imports RnD.Model.EF

Namespace EventHandler
    ''' <summary>
    ''' Handles a sample info card creation event by running the base handler's processing and then
    ''' sending a refresh notification addressed to the session's browser.
    ''' </summary>
    Public Class SampleInfoCardCreatedEventHandler
        Inherits InfoCardCreatedBaseEventHandler
        Implements IEventHandler

#Region "Variables"

        ''' <summary>
        ''' Shared by all instances, so one logger serves every event this class handles.
        ''' </summary>
        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(SampleInfoCardCreatedEventHandler))

#End Region

#Region "Constructors"

        Public Sub New(aSession As ISession(Of RnDConnection),
                       aEvent As EventData)
            ' The base constructor receives the session and event; Process later reads Session
            ' from the base to address the notification.
            MyBase.New(aSession, aEvent)
            sLogger.Info("SampleInfoCardCreatedEventHandler instance created.")
        End Sub

#End Region

#Region "Methods"
        ''' <summary>
        ''' Overloads hides the base Process. The base work runs first, so the refresh is sent only
        ''' after it completes without an exception.
        ''' </summary>
        Overloads Sub Process() Implements IEventHandler.Process
            MyBase.Process()
            sLogger.Info("SampleInfoCardCreatedEventHandler: processing started.")
            ' The Navigate notification carries an anonymous object whose Message is
            ' "forceRefresh", addressed by the session's connection name and browser GUID.
            Utils.Utils.SendMessage(MyBase.Session.ConnectionName, MyBase.Session.BrowserGuid, Messages.Interfaces.Data.NotificationType.Navigate, New With {.Message = "forceRefresh"})
        End Sub

#End Region
    End Class
End Namespace

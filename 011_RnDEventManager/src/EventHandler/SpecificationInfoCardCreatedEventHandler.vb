' Handles creation of a specification info card. It first runs the shared info-card-created
' processing of the base class. It then pushes a forceRefresh information message to the browser
' tied to the current session's connection.
Imports RnD.Common.Enums
Imports RnD.Messages.Interfaces.Data
Imports RnD.EventManager.Utils
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.EventManager

Namespace EventHandler
    Friend Class SpecificationInfoCardCreatedEventHandler
        Inherits InfoCardCreatedBaseEventHandler
        Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler

        Private Shared ReadOnly sLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(SpecificationInfoCardCreatedEventHandler))

        Public Sub New(aSession As ISession(Of RnDConnection), ByVal aEvent As EventData)
            MyBase.New(aSession, aEvent)
            sLogger.Info("SpecificationInfoCardCreatedEventHandler instance created.")
        End Sub

        ''' <summary>
        ''' Overloads hides the base Process, and interface calls land here, so the base work has to
        ''' be invoked explicitly before the refresh message goes out.
        ''' </summary>
        Public Overloads Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process
            MyBase.Process()

            sLogger.Info("SpecificationInfoCardCreatedEventHandler: processing started.")

            Dim mess = New With {.Message = "forceRefresh"}
            Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, RnD.Messages.Interfaces.Data.NotificationType.Information, mess)
        End Sub

    End Class
End Namespace

' Relays each synchronization progress update as a SynchronizationProgress notification, addressed
' to one connection, user and browser.
Imports RnD.BusinessLayer.Interfaces.GlossarySync
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Messages.Client
Imports RnD.Messages.Interfaces.Data

Namespace Glossary
    Public Class SimpleFeedbackProvider
        Implements ISynchronizationFeedbackProvider

        ''' <summary>
        ''' The auto-property initializer creates one client per provider instance, and every
        ''' SendProgress call reuses it.
        ''' </summary>
        Private Property NotificationClient As New NotificationClient

        Sub SendProgress(aPercentage As Double, aSyncObjectDTO As SyncObjectDTO, aStatus As SynchronizationProgressStatus, aMessage As String, aConnectionName As String, aUserName As String, aBrowserGuid As Guid) Implements ISynchronizationFeedbackProvider.SendProgress
            ' Percentage, status, synced object and message are packed into one typed feedback
            ' DTO.
            Notificationclient.SendTo(New Notification With {
                     .NotificationType = NotificationType.SynchronizationProgress,
                     .Data = New SynchronizationFeedbackDTO(Of SyncObjectDTO)(aPercentage, aStatus, aSyncObjectDTO, aMessage)
                }, aConnectionName, aUserName, aBrowserGuid)
        End Sub
    End Class
End Namespace

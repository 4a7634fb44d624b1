' Relays glossary synchronization progress to a client as a notification. The constructor stores a
' workspace synchronizer. Each SendProgress call uses it to convert the sync object into a
' workspace DTO, wraps that with the percentage, status and message in a synchronization feedback
' notification, and sends it to the given connection, user and browser. Failures while sending are
' logged, not rethrown.
Imports PostSharp.Patterns.Diagnostics
Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.GlossarySync
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Messages.Client
Imports RnD.Messages.Interfaces.Data

Namespace GlossarySync
    Public Class SynchronizationProviderForWorkspace : Implements ISynchronizationFeedbackProvider
        Private mLogger As ILog = LogManager.GetLogger("RnD.Glossary.Sync")
        Private Property NotificationClient As New NotificationClient
        ''' <summary>
        ''' Set once in the constructor and used on every progress call to turn a SyncObjectDTO into
        ''' a SyncObjectFromWorkspaceDTO.
        ''' </summary>
        Private mGlossarySynchronizerForWorkspace As GlossarySynchronizerForWorkspace


        Public Sub New(ByVal aGlossarySynchronizerForWorkspace As GlossarySynchronizerForWorkspace)
            mGlossarySynchronizerForWorkspace = aGlossarySynchronizerForWorkspace
            mLogger.DebugFormat("New instance of <{0}> has been created.", GetType(SynchronizationProviderForWorkspace))
        End Sub


        <BlockCustomMessagesFromLogging>
        Public Sub SendProgress(aPercentage As Double, aSyncObjectDTO As RnD.BusinessLayer.Interfaces.Model.SyncObjectDTO, aStatus As Enums.SynchronizationProgressStatus, aMessage As String,
                                      aConnectionName As String, aUserName As String, aBrowserGuid As Guid) _
                                                                                    Implements ISynchronizationFeedbackProvider.SendProgress

            Try
                ' The conversion runs inside the Try, so errors from it and from sending both fall
                ' to the handler below.
                NotificationClient.SendTo(New Notification() _
                                      With {.NotificationType = NotificationType.SynchronizationFeedback,
                                            .Data = New SynchronizationFeedbackDTO(Of RnD.BusinessLayer.Interfaces.Model.SyncObjectFromWorkspaceDTO)(aPercentage, aStatus, mGlossarySynchronizerForWorkspace.ConvertToWorkspaceDTO(aSyncObjectDTO),
                                                                                aMessage)},
                                       aConnectionName, aUserName, aBrowserGuid)
            Catch ex As Exception
                ' The exception is swallowed, so SendProgress never throws to its caller.
                mLogger.Error("Unexpected error occurred while trying to send feedback about synchronization.", ex)
            End Try
        End Sub

    End Class
End Namespace

' Entry point that exposes glossary synchronization as two operations, both delegating to a fresh
' Synchronizer built from source and target connection strings, a user name and a time zone.
' SynchronizeOnline runs the synchronization and streams progress through a feedback provider,
' while CheckSynchronisationStatus only asks which objects need synchronizing. Nothing is kept
' between calls, because each call constructs its own Synchronizer.
Imports RnD.BusinessLayer.Interfaces.GlossarySync
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.TimeZone
Imports RnD.Glossary.Sync.Glossary

Public Class GlossarySynchronizer
    Implements IGlossarySynchronizer

    ''' <summary>
    ''' Synhronize in real time. Browser is available.
    ''' </summary>
    ''' <param name="aSyncObjectDTOs"></param>
    ''' <param name="aSourceDbConnection"></param>
    ''' <param name="aTargetDbConnection"></param>
    ''' <param name="aTimeZoneId"></param>
    ''' <param name="aTargetUserName"></param>
    ''' <param name="aSourceUserName">If called from outside only, pass the executing user.</param>
    ''' <param name="aNotificationClient"></param>
    Sub SynchronizeOnline(aSyncObjectDTOs As List(Of SyncObjectDTO), aSourceDbConnection As String, aTargetDbConnection As String, aTargetUserName As String, aTimeZoneId As TimeZoneId, Optional aSourceUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing, Optional aNotificationClient As ISynchronizationFeedbackProvider = Nothing) Implements IGlossarySynchronizer.SynchronizeOnline
        ' The three positional Nothing arguments are passed as-is, while the optional source user
        ' name and browser guid are forwarded so progress can be routed back to the caller.
        Dim lSynchronizer As New Synchronizer(aSourceDbConnection, aTargetDbConnection, aTargetUserName, aTimeZoneId, Nothing, Nothing, Nothing, aSourceUserName, aBrowserGuid)
        ' When the caller supplies no provider, a SimpleFeedbackProvider is created per call, so
        ' progress goes out as notifications.
        lSynchronizer.Execute(aSyncObjectDTOs, If(aNotificationClient Is Nothing, New SimpleFeedbackProvider(), aNotificationClient))
    End Sub

    Function CheckSynchronisationStatus(aSyncObjectDTOs As List(Of SyncObjectDTO), aSourceDbConnection As String, aTargetDbConnection As String, aExecutingUsername As String, aTimeZoneId As TimeZoneId) As List(Of SyncObjectResponseDTO) Implements IGlossarySynchronizer.CheckSynchronisationStatus
        ' The executing user fills the same slot as the target user in SynchronizeOnline, and no
        ' source user or browser guid is given.
        Dim lSynchronizer As New Synchronizer(aSourceDbConnection, aTargetDbConnection, aExecutingUsername, aTimeZoneId, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The status list is returned unchanged and nothing is executed.
        Return lSynchronizer.CheckIfSynchronisationIsNeeded(aSyncObjectDTOs)
    End Function
End Class

' Wraps a RoutingEventManagerClient that is created on first use with the event manager type given
' at construction and then reused, so every ProcessEvents call on one instance goes through the
' same routing client.
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.TimeZone

Namespace EventManagerConnection
Public Class EventManagerClient
    Implements IEventManagerClient

    Private mEventManagerType As EventManagerType
    Private mRoutingEventManagerClient As RoutingEventManagerClient

    Sub New(aEventManagerType As EventManagerType)
        mEventManagerType = aEventManagerType
    End Sub

    ''' <summary>
    ''' An omitted aBrowserGuid arrives as Guid.Empty, since Nothing for a Guid is its default
    ''' value.
    ''' </summary>
    Public Sub ProcessEvents(aTransactionId As Long, _
                             aConnectionStringName As String, _
                             aTimeZoneId As TimeZoneId, _
                             Optional aUserName As String = Nothing, _
                             Optional aBrowserGuid As Guid = Nothing) _
                             Implements IEventManagerClient.ProcessEvents

        If mRoutingEventManagerClient Is Nothing Then mRoutingEventManagerClient = New RoutingEventManagerClient(mEventManagerType)
        ' The trailing True is passed on unchanged on every call.
        mRoutingEventManagerClient.ProcessEvents(aTransactionId, aConnectionStringName, aTimeZoneId, aUserName, aBrowserGuid, True)
    End Sub

End Class
End Namespace

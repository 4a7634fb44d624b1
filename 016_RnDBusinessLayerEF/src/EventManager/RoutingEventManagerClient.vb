Imports PostSharp.Aspects

Namespace EventManager
    ''' <summary>
    ''' Only one client is ever created. Any enum value other than Async or Sync leaves both
    ''' Nothing, and every call then does nothing.
    ''' </summary>
    Public Class RoutingEventManagerClient
        ''' <summary>
        ''' Forwards event processing, abort and close calls to one of two event manager clients,
        ''' chosen by the enum value given to the constructor. The fields are ReadOnly and set only
        ''' in the constructor, so the routing choice stays fixed for the life of the instance. Each
        ''' public method checks the sync client first and returns after using it, then falls
        ''' through to the async client.
        ''' </summary>
        ReadOnly mEventManagerClient As EventManagerClient
        ReadOnly mAsyncEventManagerClient As AsyncEventManagerClient

        Public Sub New(ByVal aEventManagerType As Global.RnD.Common.Enums.EventManagerType)
            Select Case aEventManagerType
                Case Global.RnD.Common.Enums.EventManagerType.Async
                    mAsyncEventManagerClient = New AsyncEventManagerClient()
                Case Global.RnD.Common.Enums.EventManagerType.Sync
                    mEventManagerClient = New EventManagerClient()
            End Select
        End Sub

        <Profiling>
        Public Sub ProcessEvents(ByVal aTransactionId As Decimal, ByVal aConnectionName As String, ByVal aTimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId, Optional ByVal aUserName As String = Nothing, Optional ByVal aBrowserGuid As Guid = Nothing, Optional ByVal aIsGsmSession As Boolean = False)
            If mEventManagerClient IsNot Nothing Then
                ' The sync client always receives False for the GSM flag. Only the async client
                ' gets aIsGsmSession.
                mEventManagerClient.ProcessEvents(aTransactionId, aConnectionName, aTimeZoneId, aUserName, aBrowserGuid, False)
                Return
            End If

            If mAsyncEventManagerClient IsNot Nothing Then
                mAsyncEventManagerClient.ProcessEvents(aTransactionId, aConnectionName, aTimeZoneId, aUserName, aBrowserGuid, aIsGsmSession)
            End If
        End Sub

        <Profiling>
        Public Sub Abort()
            ' Abort uses the same sync-first order as ProcessEvents.
            If mEventManagerClient IsNot Nothing Then
                mEventManagerClient.Abort()
                Return
            End If

            If mAsyncEventManagerClient IsNot Nothing Then
                mAsyncEventManagerClient.Abort()
            End If
        End Sub

        <Profiling>
        Public Sub Close()
            ' Neither Close nor Abort clears the field, so this wrapper keeps forwarding to the
            ' same client after either call.
            If mEventManagerClient IsNot Nothing Then
                mEventManagerClient.Close()
                Return
            End If

            If mAsyncEventManagerClient IsNot Nothing Then
                mAsyncEventManagerClient.Close()
            End If
        End Sub
    End Class
End Namespace

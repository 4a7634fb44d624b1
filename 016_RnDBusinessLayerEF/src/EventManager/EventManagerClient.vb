' Provides WCF clients that ask the event manager service to process the events of a transaction.
' The asynchronous client first calls through its service channel. If that call throws, it logs a
' warning and wraps the same arguments in an EventDataMessage. It then sends that message to an
' MSMQ queue whose address comes from the MessageQueueHttp app setting. The queue is created once,
' lazily, and shared by every instance through a static field guarded by a lock. The synchronous
' client calls only the channel and lets errors reach the caller.
Imports System.ServiceModel
Imports System.Configuration
Imports System.Messaging
Imports LorriVio.Logger
Namespace EventManager
Public Class AsyncEventManagerClient
    Inherits ClientBase(Of Global.RnD.BusinessLayer.Interfaces.IAsyncEventManager)
    Implements Global.RnD.BusinessLayer.Interfaces.IAsyncEventManager

    Private Shared ReadOnly Logger As ILog = LogManager.GetLogger(GetType(AsyncEventManagerClient))


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(aEndpointConfigurationName As String)
        MyBase.New(aEndpointConfigurationName)
    End Sub

    Public Sub New(aEndpointConfigurationName As String, aRemoteAddress As String)
        MyBase.New(aEndpointConfigurationName, aRemoteAddress)
    End Sub

    Public Sub New(aEndpointConfigurationName As String, aRemoteAddress As ServiceModel.EndpointAddress)
        MyBase.New(aEndpointConfigurationName, aRemoteAddress)
    End Sub

    Public Sub New(aBinding As ServiceModel.Channels.Binding, aRemoteAddress As ServiceModel.EndpointAddress)
        MyBase.New(aBinding, aRemoteAddress)
    End Sub

    ''' <summary>
    ''' Any exception from the channel triggers the fallback, not only communication errors; if the
    ''' queue send also fails, that exception reaches the caller.
    ''' </summary>
    Public Sub ProcessEvents(aTransactionId As Decimal, aConnectionName As String, aTimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId, Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing, Optional aIsGsmSession As Boolean = False) Implements Global.RnD.BusinessLayer.Interfaces.IAsyncEventManager.ProcessEvents
        Try
            Channel.ProcessEvents(aTransactionId, aConnectionName, aTimeZoneId, aUserName, aBrowserGuid, aIsGsmSession)
        Catch ex As Exception
            'Use the alternate channel to notify the EventManager service
            Logger.Warn("An error has occurred during the EventManager notification process. Notifying the EventManager through the alternate HTTP method.", ex)
            SendMessageOverHttp(aTransactionId, aConnectionName, aTimeZoneId, aUserName, aBrowserGuid, aIsGsmSession)
        End Try
    End Sub

    Private Sub SendMessageOverHttp(aTransactionId As Decimal, aConnectionName As String, aTimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId, Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing, Optional aIsGsmSession As Boolean = False)
        ' The optional arguments travel unchanged, so an omitted browser Guid goes out as
        ' Guid.Empty and an omitted user name as Nothing.
        Dim lMessage As New Message(New EventDataMessage With {.TransactionId = aTransactionId, .ConnectionName = aConnectionName, .TimeZoneId = aTimeZoneId, .UserName = aUserName, .BrowserGuid = aBrowserGuid, .IsGsmSession = aIsGsmSession})
        ' Single sends the message inside its own internal MSMQ transaction.
        HttpMessageQueue.Send(lMessage, MessageQueueTransactionType.Single)
    End Sub

    Private Shared _messageQueue As MessageQueue
    Private Shared ReadOnly _messageQueueLock As New Object()
    ''' <summary>
    ''' Creates the queue on first use, and the lock stops two threads from each building one. The
    ''' same instance then serves every client in the process.
    ''' </summary>
    Private ReadOnly Property HttpMessageQueue As MessageQueue
        Get
            SyncLock _messageQueueLock
            If _messageQueue Is Nothing Then
                ' The app setting supplies the rest of a direct format name, so the key must be
                ' present, otherwise ToString is called on Nothing and throws.
                _messageQueue = New MessageQueue("FormatName:DIRECT=" & ConfigurationManager.AppSettings("MessageQueueHttp").ToString())
                ' The XML formatter is told only about EventDataMessage, the sole body type sent
                ' here.
                _messageQueue.Formatter = New XmlMessageFormatter(New Type() {GetType(EventDataMessage)})
            End If
            Return _messageQueue
            End SyncLock
        End Get
    End Property
End Class

Public Class EventManagerClient
    Inherits ClientBase(Of Global.RnD.BusinessLayer.Interfaces.IEventManager)
    Implements Global.RnD.BusinessLayer.Interfaces.IEventManager

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(aEndpointConfigurationName As String)
        MyBase.New(aEndpointConfigurationName)
    End Sub

    Public Sub New(aEndpointConfigurationName As String, aRemoteAddress As String)
        MyBase.New(aEndpointConfigurationName, aRemoteAddress)
    End Sub

    Public Sub New(aEndpointConfigurationName As String, aRemoteAddress As ServiceModel.EndpointAddress)
        MyBase.New(aEndpointConfigurationName, aRemoteAddress)
    End Sub

    Public Sub New(aBinding As ServiceModel.Channels.Binding, aRemoteAddress As ServiceModel.EndpointAddress)
        MyBase.New(aBinding, aRemoteAddress)
    End Sub

    ''' <summary>
    ''' Unlike the asynchronous client, a channel failure here propagates with no queue fallback.
    ''' </summary>
    Public Sub ProcessEvents(aTransactionId As Decimal, aConnectionName As String, aTimezoneId As Global.RnD.Common.TimeZone.TimeZoneId, Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing, Optional aIsGsmSession As Boolean = False) Implements Global.RnD.BusinessLayer.Interfaces.IEventManager.ProcessEvents
        Channel.ProcessEvents(aTransactionId, aConnectionName, aTimezoneId, aUserName, aBrowserGuid, aIsGsmSession)
    End Sub
End Class
End Namespace

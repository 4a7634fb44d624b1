Imports System.Messaging
Imports System.Transactions
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.Common.Enums
Imports LorriVio.Logger
Imports System.Configuration
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Imports System.Reflection
Imports System.Threading
Imports System.Data.Entity.Infrastructure
' ReSharper disable InconsistentNaming

Module TransactionalMessageQueueHelper
    Private ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(AsyncEventManagerService))

    Friend Class MessageQueueHelper
        Public Data As EventDataMessage
        Public Message As Message
        Public Transaction As MessageQueueTransaction
    End Class

    Private ReadOnly _retryCount As Integer = InitRetryCount()

    Private Function InitRetryCount() As Integer
        Dim count As Integer
        Dim setting As String = ConfigurationManager.AppSettings("MaxRetryCycles")

        ' A missing or non-numeric MaxRetryCycles falls back to 5. Any parsed integer,
        ' including zero or a negative one, is used as it is.
        If setting Is Nothing OrElse Not Integer.TryParse(setting, count) Then
            count = 5
        End If

        Return count
    End Function


    Friend Function GetMessageData(aMessageQueue As MessageQueue) As MessageQueueHelper
        Dim transaction = New MessageQueueTransaction()
        transaction.Begin()

        GetMessageData = Nothing
        Try
            ' Waits up to 5 seconds. A timeout raises a MessageQueueException, which is not
            ' logged, and the function returns Nothing, so callers must check for it.
            Dim msg As Message = aMessageQueue.Receive(New TimeSpan(0, 0, 5), transaction)
            ' On success the transaction stays open and travels with the helper. The message
            ' leaves the queue only when that transaction is committed.
            GetMessageData = New MessageQueueHelper With {.Transaction = transaction,
                                                          .Data = CType(msg.Body, EventDataMessage),
                                                          .Message = msg}
        Catch ex As Exception
            ' Aborting puts a received message back on the queue, for example when its body
            ' cannot be read as an EventDataMessage.
            transaction.Abort()
            transaction.Dispose()

            If Not TypeOf ex Is MessageQueueException Then
                sLogger.Error("There was an error processing the message from the MessageQueue " & MessageQueue.QueueName, ex)
            End If
        End Try
    End Function

    Private _messageQueue As MessageQueue

    Friend ReadOnly Property MessageQueue() As MessageQueue
        Get
            If _messageQueue Is Nothing Then
                Dim queueName As String = ConfigurationManager.AppSettings("MessageQueueName")
                ' Matches by a case-insensitive substring of the queue name. Single throws
                ' unless exactly one private queue on the machine matches.
                _messageQueue = MessageQueue.GetPrivateQueuesByMachine(ConfigurationManager.AppSettings("MessageQueueMachineName")).Single(Function(x) x.QueueName.ToLower.Contains(queueName.ToLower))
                ' The formatter only knows EventDataMessage, so any other body fails when it
                ' is read in GetMessageData.
                _messageQueue.Formatter = New XmlMessageFormatter(New Type() {GetType(EventDataMessage)})
            End If

            Return _messageQueue
        End Get
    End Property

    ''' <summary>
    ''' Runs one received message through the callback with retries, then commits it on success
    ''' or moves it to the poison subqueue.
    ''' </summary>
    Friend Class EventProcessMonitor
        Private _succeeded As Boolean
        Private _cnt As Integer
        Private _concurrencyCnt As Integer
        Private ReadOnly _callback As Action(Of EventDataMessage)
        Private ReadOnly _msg As MessageQueueHelper

        Friend Sub New(aMessage As MessageQueueHelper, aCallback As Action(Of EventDataMessage))
            _msg = aMessage
            _callback = aCallback
        End Sub

        Friend Sub Process()
            ' A concurrency error does not use up a try, up to 10 times, and the 11th one ends
            ' the loop. With the default 5 retries the callback runs at most 15 times. A
            ' setting of zero or less poisons the message without calling the callback at all.
            While Not _succeeded AndAlso _cnt < _retryCount
                _cnt += 1
                Try
                    _callback.Invoke(_msg.Data)
                    _succeeded = True
                Catch ex As DbUpdateConcurrencyException
                    sLogger.Error("The asynchronous EventManager has encountered a Concurrency error. All changes will be reverted. Transaction with ID " & _msg.Data.TransactionId & " will be reprocessed", ex)
                    If _concurrencyCnt < 10 Then
                        _concurrencyCnt += 1
                        _cnt -= 1
                    Else
                        _cnt = _retryCount
                    End If
                    Thread.Sleep(5000)
                Catch ex As Exception
                    sLogger.Error("The asynchronous EventManager has encountered a serious error. All changes will be reverted. Try count for transaction ID " & _msg.Data.TransactionId & ": " & _cnt & " of " & _retryCount, ex)
                    Thread.Sleep(1000)
                End Try
            End While

            ' Commit removes the message for good. On failure the message is moved to the
            ' poison subqueue instead of being committed.
            If Not _succeeded Then
                Using poisoner = New MessagePoisoner()
                    poisoner.Poison(_msg)
                End Using
            Else
                _msg.Transaction.Commit()
            End If

            _msg.Transaction.Dispose()
        End Sub
    End Class

    Private Class MessagePoisoner
        Implements IDisposable

        Private _sourceQueue As MsmqQueueHandle
        Private _destQueue As MsmqQueueHandle
        ''' <summary>
        ''' Appended to the queue format name, the part after the semicolon addresses the poison
        ''' subqueue.
        ''' </summary>
        Private Const _poisonQueueName As String = ";poison"
        Private Shared ReadOnly TransactionalType As IntPtr = New IntPtr(3)

        Friend Sub Poison(aMessage As MessageQueueHelper)
            ' access 1 = MQ_RECEIVE_ACCESS, share mode 0 = MQ_DENY_NONE
            Dim result = MQOpenQueue(MessageQueue.FormatName, 1, 0, _sourceQueue)

            If Not result.Equals(0) Then
                sLogger.Error("Unable to access the queue <" & MessageQueue.QueueName & ">. Cannot move the message to <poison> subqueue. MSMQ error code: 0x" & result.ToString("X"))
                ' If a handle cannot be opened, the receive transaction is never committed, so
                ' the message is not removed from the queue.
                Exit Sub
            End If

            ' access 4 = MQ_MOVE_ACCESS, share mode 0 = MQ_DENY_NONE
            result = MQOpenQueue(MessageQueue.FormatName & _poisonQueueName, 4, 0, _destQueue)

            If Not result.Equals(0) Then
                sLogger.Error("Unable to access the <poison> subqueue of <" & MessageQueue.QueueName & "> queue. Cannot move the poisoned message. MSMQ error code: 0x" & result.ToString("X"))
                Exit Sub
            End If

            ' Aborting first returns the message to the source queue, where MQMoveMessage
            ' looks it up by LookupId.
            aMessage.Transaction.Abort()

            result = MQMoveMessage(_sourceQueue, _destQueue, aMessage.Message.LookupId, TransactionalType)

            If Not result.Equals(0) Then
                sLogger.Error("Unable to move the message from <" & MessageQueue.QueueName & "> to the <poison> queue. MSMQ error code: 0x" & result.ToString("X"))
            Else
                sLogger.Info("Failed to process the message from transaction ID " & aMessage.Data.TransactionId & ". Message was moved to the <poison> subqueue.")
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Either handle may be unset when Poison exited early, which is why both are
            ' checked for Nothing.
            If _sourceQueue IsNot Nothing Then _sourceQueue.Dispose()
            If _destQueue IsNot Nothing Then _destQueue.Dispose()
        End Sub
    End Class

    Friend NotInheritable Class MsmqQueueHandle
        Inherits SafeHandleZeroOrMinusOneIsInvalid

        Friend Sub New()
            MyBase.New(True)
        End Sub

        Protected Overrides Function ReleaseHandle() As Boolean
            ' MSMQ returns a negative code on failure, so any non-negative result counts as
            ' released.
            Return MQCloseQueue(Me.handle) >= 0
        End Function
    End Class

    <DllImport("mqrt.dll", CharSet:=CharSet.Unicode)>
    Public Function MQOpenQueue(<MarshalAs(UnmanagedType.LPWStr)> ByVal formatName As String, <MarshalAs(UnmanagedType.I4)> ByVal access As Integer, <MarshalAs(UnmanagedType.I4)> ByVal shareMode As Integer, <Out()> ByRef handle As MsmqQueueHandle) As Integer
    End Function

    <DllImport("mqrt.dll", CharSet:=CharSet.Unicode)>
    Public Function MQCloseQueue(
           ByVal handle As IntPtr) As Integer

    End Function

    <DllImport("mqrt.dll", CharSet:=CharSet.Unicode)>
    Public Function MQMoveMessage(ByVal sourceQueueHandle As MsmqQueueHandle,
        ByVal destinationQueueHandle As MsmqQueueHandle,
        ByVal lookupId As Long,
        ByVal transaction As IntPtr) As Integer
    End Function
End Module
' ReSharper restore InconsistentNaming

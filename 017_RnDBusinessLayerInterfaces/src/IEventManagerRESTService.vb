' Service contract with event-processing operations keyed by database name. It can process a batch
' of transactions, process one transaction, or reschedule timed events.
Imports System.ServiceModel

' Service to expose event manager functionality via REST 
' ReadMore: https://msdn.microsoft.com/en-us/library/ms731139(v=vs.110).aspx

<ServiceContract>
Public Interface IEventManagerRESTService

    <OperationContract>
    Function ProcessAllEvents(aDatabase As String, aNumberOfTransactions As Integer) As List(Of Decimal)

    <OperationContract>
    Function ProcessEvents(aDatabase As String, aTransactionId As Integer) As String

    <OperationContract>
    Function RescheduleTimedEvents(aDatabase As String) As String

End Interface

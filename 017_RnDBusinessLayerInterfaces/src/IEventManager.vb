' WCF contract for processing a transaction's events as a request and reply, unlike the one-way
' asynchronous contract. TransactionFlow set to Allowed lets the call join a transaction the
' client flows in.
Imports System
Imports System.ServiceModel
Imports System.ServiceModel.Web
Imports RnD.Common.TimeZone

' ReadMore: https://msdn.microsoft.com/en-us/library/ms733681(v=vs.110).aspx
<ServiceContract([Namespace]:="RnD.EventManager", name:="EventManager")>
Public Interface IEventManager
	<OperationContract(name:="ProcessEvents")>
	<WebGet(BodyStyle:=WebMessageBodyStyle.Wrapped)>
       <TransactionFlow(TransactionFlowOption.Allowed)>
       Sub ProcessEvents(aTransactionId As Decimal, aConnectionName As String, aTimezoneId As TimeZoneId,
					  Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing,
					  Optional aIsGsmSession As Boolean = False)
End Interface

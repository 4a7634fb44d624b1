' WCF contract for processing the events of one transaction against a named connection in a given
' time zone. The user, browser and GSM-session values are optional.
Imports System
Imports System.ServiceModel
Imports RnD.Common.TimeZone

' ReadMore: https://msdn.microsoft.com/en-us/library/ms733681(v=vs.110).aspx
<ServiceContract([Namespace]:="RnD.EventManager", name:="AsyncEventManager")>
Public Interface IAsyncEventManager
	''' <summary>
	''' IsOneWay means the caller gets no reply once the message is sent.
	''' </summary>
	<OperationContract(IsOneWay:=True, Name:="ProcessEvents")>
	Sub ProcessEvents(aTransactionId As Decimal, aConnectionName As String, aTimeZoneId As TimeZoneId,
					  Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing,
					  Optional aIsGsmSession As Boolean = False)
End Interface

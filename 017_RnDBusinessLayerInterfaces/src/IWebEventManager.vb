' Exposes two IEventManager operations as a WCF service callable through HTTP GET. Each operation
' allows a caller's transaction to flow in.
Imports System.ServiceModel
Imports System.ServiceModel.Web

<System.ServiceModel.ServiceContract(Namespace:="RnD.EventManager", Name:="EventManager")>
Public Interface IWebEventManager
    Inherits IEventManager

    ''' <summary>
    ''' Both arguments arrive as query-string text, so the date time comes in as a String and any
    ''' parsing happens in the implementation.
    ''' </summary>
    <System.ServiceModel.OperationContract(Name:="ProcessTimedEvents")>
    <System.ServiceModel.TransactionFlow(System.ServiceModel.TransactionFlowOption.Allowed)>
    <WebGet(UriTemplate:="ProcessTimedEvents/?aDateTime={aDateTime}&aConnectionName={aConnectionName}", BodyStyle:=WebMessageBodyStyle.Wrapped)>
    Sub ProcessTimedEvents(aDateTime As String, aConnectionName As String)

    ''' <summary>
    ''' Takes only the connection name and no date.
    ''' </summary>
    <System.ServiceModel.OperationContract(Name:="ProcessUnprocessedTimedEvents")>
    <System.ServiceModel.TransactionFlow(System.ServiceModel.TransactionFlowOption.Allowed)>
    <WebGet(UriTemplate:="ProcessUnprocessedTimedEvents/?aConnectionName={aConnectionName}", BodyStyle:=WebMessageBodyStyle.Wrapped)>
    Sub ProcessUnprocessedTimedEvents(aConnectionName As String)

End Interface

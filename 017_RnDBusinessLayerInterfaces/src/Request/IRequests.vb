' Declares the request list services behind paged grids: a page of headers with layout fields and
' filters, a matching count, the child and parent requests of one request, and the active
' requests.
Namespace Request

  Public Interface IRequests

    Function GetHeaders(ByVal aTaskFilters As List(Of Model.TaskFilterDTO), ByVal aLayoutFields As List(Of String), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, ByVal aScannedElements As Decimal(), ByVal Optional workspaceIds As List(Of Decimal) = Nothing, ByVal Optional aFilterExpression As String = Nothing, Optional ByVal aWorkspaceId As Decimal? = Nothing) As Model.ODataWrapper(Of Model.RequestFullDTO)

    ''' <summary>
    ''' Takes most of the GetHeaders filter arguments but no layout fields, skip or take, so it can
    ''' report the total behind a page.
    ''' </summary>
    Function GetCount(ByVal aTaskFilters As List(Of Model.TaskFilterDTO), ByVal aOrderBy As String, ByVal aScannedElements As Decimal(), Optional ByVal aFilterExpression As String = Nothing, Optional ByVal aWorkspaceId As Decimal? = Nothing) As Integer

    Function GetChildRequestHeaders(ByVal aRequestId As Decimal?, Optional aLayoutFields As List(Of String) = Nothing) As IQueryable(Of Model.RequestFullDTO)

    Function GetParentRequestHeaders(ByVal aRequestId As Decimal) As IQueryable(Of Model.RequestFullDTO)

    Function GetActiveRequests() As IQueryable(Of Model.RequestFullDTO)

  End Interface

End Namespace

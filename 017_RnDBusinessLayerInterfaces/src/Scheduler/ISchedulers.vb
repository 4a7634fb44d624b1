' Declares a paged header query and a matching count over scheduler records. Both take task
' filters, an order expression, scanned element ids and an optional filter expression. Only
' GetHeaders also takes layout fields, skip and take paging, and optional workspace ids.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Scheduler
    Public Interface ISchedulers
        Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aLayoutFields As List(Of String), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, ByVal aScannedElements() As Decimal, Optional workspaceIds As List(Of Decimal) = Nothing, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of SchedulerFullDTO)
        Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, aScannedElements() As Decimal, Optional aFilterExpression As String = Nothing) As Integer

    End Interface
End Namespace

' Declares read-only scheduler-template queries in two styles. One returns an IQueryable driven by
' Web API OData query options; the other is a filter-based, paged GetHeaders with a matching
' GetCount.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query

Namespace SchedulerTemplate
    Public Interface ISchedulerTemplates
        Function GetSchedulerTemplatesHeader(ByVal aOqo As ODataQueryOptions(Of SchedulerTemplateFullDTO)) As IQueryable(Of SchedulerTemplateFullDTO)
        ''' <summary>
        ''' aSkip and aTake page the headers. GetCount takes the same filter, order, scanned-element
        ''' and filter-expression arguments, but no layout fields and no paging.
        ''' </summary>
        Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aLayoutFields As List(Of String), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, ByVal aScannedElements() As Decimal, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of SchedulerTemplateFullDTO)
        Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aScannedElements() As Decimal, Optional aFilterExpression As String = Nothing) As Integer
    End Interface
End Namespace

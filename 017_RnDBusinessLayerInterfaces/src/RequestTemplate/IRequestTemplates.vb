' Declares the list services for request templates: a filtered, sorted page of headers with a
' matching count, and queries over full templates and headers. One of these queries takes Web API
' OData query options directly.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query

Namespace RequestTemplate

  Public Interface IRequestTemplates

    Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, Optional ByVal aScannedElements As Decimal() = Nothing, Optional ByVal aFilterExpression As String = Nothing) As ODataWrapper(Of RequestTemplateFullDTO)

    ''' <summary>
    ''' Takes the GetHeaders arguments without skip and take, so it can report the total size behind
    ''' a page.
    ''' </summary>
    Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, Optional ByVal aScannedElements As Decimal() = Nothing, Optional ByVal aFilterExpression As String = Nothing) As Integer

    Function GetRequestTemplatesFull() As IQueryable(Of RequestTemplateFullDTO)

    Function GetRequestTemplatesHeader(ByVal aOqo As ODataQueryOptions(Of RequestTemplateFullDTO)) As IQueryable(Of RequestTemplateFullDTO)

    Function GetRequestTemplatesHeaderAttribute() As IQueryable(Of RequestTemplateFullDTO)

  End Interface

End Namespace

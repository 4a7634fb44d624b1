' Declares the sample queries: by request, by parent and child relations, filtered paged headers
' with a matching count, and active samples. Every return is IQueryable except two: the paged
' overload wraps its page in ODataWrapper, and GetCount returns an Integer.
Imports System.Collections.Generic
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample
    Public Interface ISamples

        Function GetHeaders(aRequestId As [Decimal]) As IQueryable(Of SampleFullDTO)

        Function GetChildSamplesHeaders(aSampleId As Decimal) As IQueryable(Of SampleFullDTO)

        Function GetParentSamplesHeaders(aSampleId As Decimal) As IQueryable(Of SampleFullDTO)

        Function GetParentRequestsHeaders(aSampleId As Decimal) As IQueryable(Of RequestFullDTO)

        Function GetChildSamples(aRequestId As Decimal?, aLayoutFields As List(Of String)) As IQueryable(Of SampleFullDTO)

        Function GetSubSamples(aSampleId As Decimal?, aLayoutFields As List(Of String)) As IQueryable(Of SampleFullDTO)

        Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, aScannedElements As [Decimal](), Optional workspaceIds As List(Of [Decimal]) = Nothing, Optional aFilterExpression As String = Nothing, Optional aWorkspaceId As Decimal? = Nothing) As ODataWrapper(Of SampleFullDTO)
        ''' <summary>
        ''' Mirrors the paged GetHeaders without layout fields, skip, take or the workspaceIds list.
        ''' With a count of 45 and aTake of 20, pages start at aSkip 0, 20 and 40.
        ''' </summary>
        Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements As [Decimal](), Optional aFilterExpression As String = Nothing, Optional aWorkspaceId As Decimal? = Nothing) As Integer

        Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO)) As IQueryable(Of SampleFullDTO)

        Function GetActiveSamples() As IQueryable(Of SampleFullDTO)
    End Interface
End Namespace

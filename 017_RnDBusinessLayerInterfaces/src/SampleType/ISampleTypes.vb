' Declares the sample-type list queries: a filtered paged header query with a matching count,
' headers by sample template or by request template, active headers, full lists, and OData-driven
' and attribute header reads.
Imports System.Collections.Generic
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SampleType
    Public Interface ISampleTypes

        Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements As [Decimal]() = Nothing, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of SampleTypeFullDTO)

        Function GetSampleHeaders(aSampleTemplate As [Decimal]?, aSampleTemplateVersion As [Decimal]?) As IQueryable(Of SampleTypeHeaderDTO)

        ''' <summary>
        ''' Takes the filters, ordering, scanned ids and filter expression of GetHeaders without
        ''' skip and take, so one argument set serves both a total and a page.
        ''' </summary>
        Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, Optional aScannedElements As [Decimal]() = Nothing, Optional aFilterExpression As String = Nothing) As Integer

        Function GetHeaders(aRequestTemplate As [Decimal]?, aRequestTemplateVersion As [Decimal]?) As IQueryable(Of SampleTypeHeaderDTO)

        Function GetActiveSampleTypeHeaders() As IQueryable(Of SampleTypeHeaderDTO)

        Function GetSampleTypesFull() As IQueryable(Of SampleTypeFullDTO)

        Function GetSampleTypesHeader(oDataQueryOptions As ODataQueryOptions(Of SampleTypeFullDTO)) As IQueryable(Of SampleTypeFullDTO)

        Function GetSampleTypesHeaderFiltered(oDataQueryOptions As ODataQueryOptions(Of SampleTypeKeysDTO)) As IQueryable(Of SampleTypeKeysDTO)

        Function GetSampleTypesHeaderAttribute() As IQueryable(Of SampleTypeFullDTO)

    End Interface
End Namespace

Imports System.Web.Http.OData.Query
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Namespace WorksheetType
    ''' <summary>
    ''' This interface represents all calls for work sheet type.
    ''' </summary>
    Public Interface IWorksheetTypes
        ''' <summary>
        ''' This function return collection of worksheet types for specific task type.
        ''' Standard properties should be displayed according to Standard Property Layout of the response Wo.
        ''' Infofields should be displayed according to the Info Field Layout assigned to the Wo.
        ''' </summary>
        ''' <returns>collection of worksheet types </returns>
        Function GetActiveHeaders(aTaskFilterDtos As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, Optional ByVal aScannedElements() As Decimal = Nothing, Optional ByVal aFilterExpression As String = Nothing) As ODataWrapper(Of WorksheetTypeHeaderDTO)
        ''' <summary>
        ''' Same filters as GetActiveHeaders without aSkip and aTake. Pass identical values to count
        ''' the listed page set.
        ''' </summary>
        Function GetCount(aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, Optional ByVal aScannedElements() As Decimal = Nothing, Optional ByVal aFilterExpression As String = Nothing) As Integer


        Function GetAllWorksheetType() As IQueryable(Of WorksheetTypeHeaderDTO)
        Function GetActiveWorksheetType() As IQueryable(Of WorksheetTypeHeaderDTO)
        ''' <summary>
        ''' The options are typed to WorksheetTypeFullDTO, so OData query options bind to the full
        ''' DTO's properties.
        ''' </summary>
        Function GetHeaders(ByVal aOqo As ODataQueryOptions(Of WorksheetTypeFullDTO)) As IQueryable(Of WorksheetTypeFullDTO)
        ''' <summary>
        ''' Takes no arguments and returns a composable IQueryable of full DTOs.
        ''' </summary>
        Function GetHeadersWithAttributes() As IQueryable(Of WorksheetTypeFullDTO)

    End Interface
End Namespace

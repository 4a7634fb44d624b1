Imports System.Web.Http.OData.Query
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Worksheet
    ''' <summary>
    ''' This interface represents all calls for work sheet type.
    ''' </summary>
    Public Interface IWorksheets
        ''' <summary>
        ''' This function return collection of worksheet types for specific task type.
        ''' Standard properties should be displayed according to Standard Property Layout of the response Wo.
        ''' Infofields should be displayed according to the Info Field Layout assigned to the Wo.
        ''' </summary>
        ''' <returns>collection of worksheet types </returns>
        Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aLayoutFields As List(Of String), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, ByVal aScannedElements() As Decimal, Optional ByVal aFilterExpression As String = Nothing) As ODataWrapper(Of WorksheetFullDTO)

        ''' <summary>
        ''' aScannedElements is required, and aFilterExpression defaults to Nothing. Match the
        ''' GetHeaders arguments to count the same rows.
        ''' </summary>
        Function GetCount(aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aScannedElements() As Decimal, Optional ByVal aFilterExpression As String = Nothing) As Integer

        ''' <summary>
        ''' Takes no arguments and returns a composable IQueryable.
        ''' </summary>
        Function GetActiveWorksheets() As IQueryable(Of WorksheetFullDTO)
    End Interface
End Namespace

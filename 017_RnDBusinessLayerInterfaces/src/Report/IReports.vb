Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Report

    ''' <summary>
    ''' Interface offered operation on a list of reports - get report header information
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IReports
        ''' <summary>
        ''' Get a list of reports related information based on report type and task
        ''' </summary>
        ''' <returns>Report related information</returns>
        ''' <remarks></remarks>
        Function GetHeaders(ByVal aReportType As String, ByVal aTaskId As Decimal) As IQueryable(Of ReportHeaderDTO)
        ''' <summary>
        ''' Unfiltered overload: returns all reports, without the report type and task filter.
        ''' </summary>
        Function GetHeaders() As IQueryable(Of ReportHeaderDTO)
    End Interface
End Namespace

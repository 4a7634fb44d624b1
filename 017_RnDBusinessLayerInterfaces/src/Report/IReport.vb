Imports RnD.BusinessLayer.Interfaces.Model

Namespace Report

    ''' <summary>
    ''' Interface definition for Report objects
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IReport
        ''' <summary>
        ''' Gets report header 
        ''' </summary>
        ''' <param name="aReportId">aReportId contains the unique identifier of the current Report.</param>
        ''' <returns>report header dto</returns>
        ''' <remarks></remarks>
        Function GetHeader(aReportId As Decimal) As ReportHeaderDTO
    End Interface
End Namespace

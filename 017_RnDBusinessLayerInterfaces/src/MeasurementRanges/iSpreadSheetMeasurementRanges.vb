Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Namespace MeasurementRanges
    ''' <summary>
    ''' Spreadsheet variant of measurement range handling. One overload returns the evaluated DTO.
    ''' The other returns nothing and works through the helper it is given.
    ''' </summary>
    Public Interface ISpreadSheetMeasurementRanges


#Region "Methods"

        ''' <summary>
        ''' Returns a SpreadSheetMeasurementRangesDTO with the evaluated mrv/error texts and handled measurement ranges for the given result
        ''' </summary>
        ''' <param name="aData">the spreadsheetmeasurementrangresDTO with input values</param>
        ''' <returns>SpreadSheetMeasurementRangesDTO with evaluated mrv/error texts and handled measurement ranges for the given result</returns>
        ''' <remarks></remarks>
        Function HandleMeasurementRanges(aData As SpreadSheetMeasurementRangesDTO) As SpreadSheetMeasurementRangesDTO

        ''' <summary>
        ''' Handle Measurement Ranges for a subjacent workbook
        ''' </summary>
        ''' <param name="aCell"></param>
        ''' <param name="aHelper"></param>
        ''' <remarks></remarks>
        Sub HandleMeasurementRanges(aCell As MethodCellHeaderDTO, aHelper As IUnilinkSpreadSheetMeasurementRangesHelper)

#End Region

    End Interface
End Namespace

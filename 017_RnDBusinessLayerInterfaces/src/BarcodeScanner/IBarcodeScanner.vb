' Declares barcode scan entry points: a general scan, scans resolved inside a worksheet or plate
' detail view at a selected position, a worklist scan with its own response type, and a preamble
' string.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Model.BarcodeScanner

Namespace BarcodeScanner
    Public Interface IBarcodeScanner
        Function GetPreamble() As String

        Function ExecuteScan(aScannedValue As String) As IBarcodeScanResponse

        ''' <summary>
        ''' The worksheet variant takes a nullable selected row plus a selected cell DTO, while the
        ''' plate variant requires both row and column as plain decimals.
        ''' </summary>
        Function ExecuteWorksheetDetailsScan(aWorksheetId As Decimal, aScannedValue As String, aSelectedRow As Decimal?, aSelectedCell As WorksheetDetailsSavableDataDTO) As IBarcodeScanInDetailsReponse

        Function ExecutePlateDetailsScan(aPlateId As Decimal, aScannedValue As String, aSelectedRow As Decimal, aSelectedColumn As Decimal) As IBarcodeScanInDetailsReponse

        Function ExecuteWorklistScan(aScannedValue As String) As BarcodeScanWorklistResponseDTO
    End Interface
End Namespace

Imports RnD.Model.BarcodeScanner
Namespace CustomFunctionTypes
  ''' <summary>
  ''' Interface for customer implemented codeScanner functions.
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface IBarcodeScannerFunction
    Inherits Common.CustomFunctions.IBaseCustomFunction

    ''' <summary>
    ''' Method that will be executed when a new barcode is scanned.
    ''' </summary>
    ''' <param name="aScannedValue">The value to handle.</param>
    ''' <returns>An appropriate response.</returns>
    ''' <remarks></remarks>
    Function Execute(ByVal aScannedValue As String) As BarcodeScanResponse


    ''' <summary>
    ''' Method that will be executed when a new barcode in WorksheetDetails is scanned.
    ''' </summary>
    ''' <param name="aWorksheetId">The Id of the worksheet in which this barcodescan is done.</param>
    ''' <param name="aScannedValue">The value to handle.</param>
    ''' <param name="aSelectedRow">The selected row in the case of sampleColumn</param>
    ''' <param name="aSelectedCell">The selected cell ("SAMPLE COLUMN" aka ISchDssSam)</param>
    ''' <returns>An appropriate response.</returns>
    ''' <remarks></remarks>
    Function ExecuteForWorksheetDetails(ByVal aWorksheetId As Decimal,
                                        ByVal aScannedValue As String,
                                        ByVal aSelectedRow As Decimal?,
                                        ByVal aSelectedCell As Model.ICustomizationObject) As BarcodeScanInDetailsReponse

    ''' <summary>
    ''' Method that will be executed when a new barcode in Plate Details is scanned.
    ''' </summary>
    ''' <param name="aPlateId">The Id of the active plate.</param>
    ''' <param name="aScannedValue">The value to handle.</param>
    ''' <param name="aSelectedRow">The selected row.</param>
    ''' <param name="aSelectedColumn">The selected column.</param>
    ''' <returns>An appropriate response.</returns>
    ''' <remarks></remarks>
    Function ExecuteForPlateDetails(ByVal aPlateId As Decimal,
                                   ByVal aScannedValue As String,
                                   ByVal aSelectedRow As Decimal,
                                   ByVal aSelectedColumn As Decimal) As BarcodeScanInDetailsReponse

    ''' <summary>
    ''' Method that will be executed when a new barcode in Worklist is scanned.
    ''' </summary>
    ''' <param name="aScannedValue">The value to handle.</param>
    ''' <returns>An appropriate response.</returns>
    ''' <remarks></remarks>
    Function ExecuteForWorklist(ByVal aScannedValue As String) As BarcodeScanWorklistResponse

  End Interface


End Namespace

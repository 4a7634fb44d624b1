''' <summary>
''' Contract that takes a source spreadsheet id and returns a Decimal.
''' </summary>
Public Interface ISpreadSheetTransferer
    Function TransferSpreadSheet( _
        ByVal aSpreadsheetIdFromSource As Decimal) _
        As Decimal

End Interface

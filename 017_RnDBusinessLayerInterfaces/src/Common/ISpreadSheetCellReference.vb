' Exposes a read-only cell address made of a sheet name and row and column numbers.
Namespace Common
    Public Interface ISpreadSheetCellReference
        ReadOnly Property SheetName As [String]
        ReadOnly Property Row As Integer
        ReadOnly Property Column As Integer
    End Interface
End Namespace

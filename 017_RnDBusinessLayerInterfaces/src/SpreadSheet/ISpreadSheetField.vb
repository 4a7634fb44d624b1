' Declares generic writes of spreadsheet cells into a parent of type T. A write targets either one
' cell by id or a range given as rows of cells.
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet

Namespace SpreadSheet
    Public Interface ISpreadSheetField(Of T)

        Sub SetCell(ByVal aSpreadSheetParent As T, ByVal aCellId As String, ByVal aCell As SheetCellDTO)
        Sub SetCells(ByVal aSpreadSheetParent As T, ByVal aCellRangeId As String, ByVal aCells As List(Of List(Of SheetCellDTO)))
    End Interface
End Namespace

Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet

Namespace Sample
    ''' <summary>
    ''' Sets cells of a sample method cell's spreadsheet; cell and range ids address cells in that spreadsheet.
    ''' </summary>
    Public Interface ISampleSpreadSheetMethodCell

        Sub SetCell(aField As MethodCellHeaderDTO, aCellId As String, aCell As SheetCellDTO)
        Sub SetCells(aField As MethodCellHeaderDTO, aCellRangeId As String, aCells As List(Of List(Of SheetCellDTO)))

    End Interface
End Namespace

Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet

Namespace Workflow
    ''' <summary>
    ''' Sets cells of a workflow info field's spreadsheet; cell and range ids address cells in that spreadsheet.
    ''' </summary>
    Public Interface IWorkflowSpreadSheetInfoField

        Sub SetCell(aInfoField As InfoFieldDTO, aCellId As String, aCell As SheetCellDTO)
        Sub SetCells(aInfoField As InfoFieldDTO, aCellRangeId As String, aCells As List(Of List(Of SheetCellDTO)))

    End Interface
End Namespace

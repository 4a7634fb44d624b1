' Declares the public operations for writing a single cell or a range of cells into an info
' field's spreadsheet.
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet

Namespace Global.RnD.BusinessLayer.Interfaces.Sample
	Public Interface ISampleSpreadSheetInfoField

		Sub SetCell(aInfoField As InfoFieldDTO, aCellId As String, aCell As SheetCellDTO)
		''' <summary>
		''' The cells are passed as a list of rows, each row a list of cells.
		''' </summary>
		Sub SetCells(aInfoField As InfoFieldDTO, aCellRangeId As String, aCells As List(Of List(Of SheetCellDTO)))

	End Interface
End Namespace

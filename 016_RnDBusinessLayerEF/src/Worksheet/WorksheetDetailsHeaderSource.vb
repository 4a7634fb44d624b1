' Turns ordered column definitions into a grid header with one cell per definition. The title
' becomes the cell's single row, and the editable, hidden, width and format settings are copied
' across.
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid

Namespace Worksheet
	''' <summary>
	''' Grid header source
	''' </summary>
	Friend Class WorksheetDetailsHeaderSource

		''' <summary>
		''' Populates the header.
		''' </summary>
		''' <param name="aHeaderItems">The header items.</param>
		Friend Function PopulateHeader(aHeaderItems As List(Of WorksheetDetailsColumnDefinition)) As RnDSuiteGridHeaderDTO
			Dim lHeader As New RnDSuiteGridHeaderDTO() With {
				.Cells = New List(Of RnDSuiteGridHeaderCellDTO)()
			}

			' The running index links each header cell to its data column, so the third definition
			' gets DataObject Cells.Cell2.
			Dim lHeaderCellIndex = 0

			For Each lHeaderItem In aHeaderItems
				lHeader.Cells.Add(New RnDSuiteGridHeaderCellDTO() With {
					.CellRows = New List(Of String)() From {
						lHeaderItem.Title
					},
					.DataObject = String.Format("Cells.Cell{0}", lHeaderCellIndex),
					.Editable = lHeaderItem.Editable,
					.Hidden = lHeaderItem.Hidden,
					.DisplayWidth = lHeaderItem.DisplayWidth,
					.Style = "color: #464646;",
					.ShouldApplyFormat = lHeaderItem.ShouldApplyFormat
				})

				lHeaderCellIndex += 1
			Next

			Return lHeader
		End Function
	End Class

End Namespace

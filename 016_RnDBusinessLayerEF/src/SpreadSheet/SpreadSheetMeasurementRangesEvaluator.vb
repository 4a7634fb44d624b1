' Extracts measurement-range input from the first worksheet of a spreadsheet and writes computed
' results back into it. The constructor reads the MeasurementRanges configuration once into column
' indexes, a fixed component or a component column, and either a fixed dilution read from one cell
' or a per-row dilution column. GetData walks the rows in ID order and builds component, value and
' dilution entries keyed by row ID. MapMeasurementRanges takes results keyed the same way, passes
' each valid value to the helper and stores it in that row's target cell.
Option Strict On
Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.EF.Common.SpreadSheetUtilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Model
Imports RnD.Model.EF

Namespace SpreadSheet
	Class SpreadSheetMeasurementRangesEvaluator
		''' <summary>
		''' Matches a single cell reference such as B3: group 1 is the column letters and group 2 is
		''' the one-based row number.
		''' </summary>
		Private Shared ReadOnly mDilutionRegEx As New Regex("^([A-Z]+)(\d+)$", RegexOptions.IgnoreCase)
		Private ReadOnly mSpreadSheet As SpreadSheetDTO

		Private mComponentId As Decimal?
		Private mComponentColumn As Integer?
		Private mDilutionColumn As Integer
		Private mTargetColumn As Integer
		Private mHasHeader As Boolean
		Private mDilutionValue As Double?
		Private mInitialized As Boolean

		Public Sub New(aSs As SpreadSheetDTO)
			mSpreadSheet = aSs
			Init()
		End Sub

		Private Sub Init()
			Dim lMeasurementRanges As MeasurementRangesConfig = mSpreadSheet.Custom.MeasurementRanges
			mComponentId = lMeasurementRanges.Component
			mHasHeader = lMeasurementRanges.HasHeaders
			' A blank component column leaves the index Nothing, which GetData treats as having no
			' component column.
			mComponentColumn = If(String.IsNullOrWhiteSpace(lMeasurementRanges.ComponentColumn), mComponentColumn, ColumnLetterToColumnIndex(lMeasurementRanges.ComponentColumn))
			mTargetColumn = If(String.IsNullOrWhiteSpace(lMeasurementRanges.Target), 0, ColumnLetterToColumnIndex(lMeasurementRanges.Target))
			If lMeasurementRanges.DilutionType.HasValue Then
				Select Case CInt(lMeasurementRanges.DilutionType)
					Case CInt(SpreadSheetDilutionType.Column)
						mDilutionColumn = ColumnLetterToColumnIndex(lMeasurementRanges.Dilution)
					Case Else
						' Any other dilution type names one cell. For B3, column B is kept and the
						' row whose ID is 3 minus 1 supplies one dilution for every row. If that
						' cell is missing or not numeric, the fixed value stays Nothing and each
						' row's own cell in column B is used instead.
						Dim lMatch As Match = mDilutionRegEx.Match(lMeasurementRanges.Dilution)
						' A successful match has exactly one capture. On no match, the dilution
						' column stays 0 and no fixed value is set.
						If lMatch.Captures.Count.Equals(1) Then
							mDilutionColumn = ColumnLetterToColumnIndex(lMatch.Groups(1).Value)
							Dim lRowIndex As Integer
							mDilutionValue = If(Integer.TryParse(lMatch.Groups(2).Value, lRowIndex), GetDilution(lRowIndex - 1, mDilutionColumn), 1.0)
						End If
				End Select
			End If

			' GetData returns Nothing unless a target column and either a fixed component or a
			' component column are configured.
			mInitialized = (mComponentId.HasValue OrElse Not String.IsNullOrWhiteSpace(lMeasurementRanges.ComponentColumn)) AndAlso Not String.IsNullOrWhiteSpace(lMeasurementRanges.Target)
		End Sub

		Private Function GetDilution(aRow As Integer, aCol As Integer) As Double?
			Dim lResult As Double? = Nothing
			' Rows and cells are found by ID, not by list position. A missing row or cell gives
			' Nothing.
			Dim lRow As SheetRowDTO = mSpreadSheet.Sheets.First().Rows.FirstOrDefault(Function(x) x.ID.Equals(aRow))
			If lRow IsNot Nothing AndAlso lRow.Cells IsNot Nothing AndAlso lRow.Cells.Count > 0 Then
				lResult = GetDilution(lRow, aCol)
			End If

			Return lResult

		End Function

		Private Shared Function GetDilution(aRow As SheetRowDTO, aCol As Integer) As Double?
			Dim lResult As Double? = Nothing

			Dim lCell As SheetCellDTO = aRow.Cells.FirstOrDefault(Function(x) x.ID.Equals(aCol))
			Dim lVal As Double
			If lCell IsNot Nothing AndAlso Double.TryParse(lCell.Value, lVal) Then
				lResult = lVal
			End If

			Return lResult
		End Function

		Private Function GetComponent(aData As MeasurementRangesData, aRow As SheetRowDTO, aCorrectRow As Boolean) As Boolean
			If mComponentId.HasValue Then
				aData.ComponentId = mComponentId
				Return True
			Else
				' A fixed component id applies to every row, even one out of sequence. Otherwise
				' the name is read only when the row ID equals the expected running index, so a
				' gap in row IDs ends GetData's loop.
				If Not aCorrectRow Then Return False

				Dim lCell As SheetCellDTO = aRow.Cells.FirstOrDefault(Function(x) x.ID.Equals(mComponentColumn.Value))
				Dim lCompName As String = If(lCell Is Nothing, Nothing, lCell.Value)
				If String.IsNullOrWhiteSpace(lCompName) Then Return False
				aData.Component = lCompName
			End If
			Return True
		End Function

		Private Function GetValue(aData As MeasurementRangesData, aRow As SheetRowDTO) As Boolean
			Dim lCell As SheetCellDTO = aRow.Cells.FirstOrDefault(Function(x) x.ID.Equals(mTargetColumn))
			If lCell Is Nothing Then Return False
			Dim lVal As Decimal
			' A numeric ValueR wins over the text, and text that does not parse gives zero. False
			' is returned only when the target cell is absent.
			aData.Value = If(lCell.ValueR.HasValue, CDec(lCell.ValueR.Value), If(Decimal.TryParse(lCell.Value, lVal), lVal, Decimal.Zero))
			Return aData.Value.HasValue
		End Function

		Private Shared Function IsEmptyRow(aRow As SheetRowDTO) As Boolean
			Return If(aRow.Cells Is Nothing, True, aRow.Cells.Count.Equals(0))
		End Function

		Friend Function GetData(aCell As MethodCellHeaderDTO) As SpreadSheetMeasurementRangesDTO
			If Not mInitialized Then Return Nothing
			Dim lData = New Dictionary(Of Integer, MeasurementRangesData)
			Dim lResult As New SpreadSheetMeasurementRangesDTO With {
					.Data = lData,
					.Context = aCell
			}
			Dim lRows As List(Of SheetRowDTO) = mSpreadSheet.Sheets.First().Rows
			Dim lSortedRows As List(Of SheetRowDTO) = lRows.OrderBy(Function(x) x.ID).ToList
			Dim lEnumerator As List(Of SheetRowDTO).Enumerator = lSortedRows.GetEnumerator()
			Dim lNoCompCol As Boolean = Not mComponentColumn.HasValue
			Dim lFirst As SheetRowDTO
			Dim lFirstRow As Integer
			Dim lI As Integer
			Dim lRowsCount As Integer

			lRowsCount = lSortedRows.Count
			' With a component column, the data must begin at the top: the lowest row ID may be at
			' most 1 with a header, or 0 without one.
			If lRowsCount.Equals(0) OrElse (Not lNoCompCol AndAlso lSortedRows(0).ID > If(mHasHeader, 1, 0)) Then
				Return Nothing
			End If

			' The first sorted row is skipped as the header whatever its ID, and lI holds the row
			' ID expected next.
			If mHasHeader Then lEnumerator.MoveNext()
			lI = If(mHasHeader, 1, 0)
			While lEnumerator.MoveNext()

				Dim lCurRow As SheetRowDTO = lEnumerator.Current
				Dim lRowNumber As Integer = Decimal.ToInt32(lCurRow.ID)
				Dim lRowData = New MeasurementRangesData
				Dim lIsEmptyRow = IsEmptyRow(lCurRow)
				' Example with a header and row IDs 0, 1, 2, 4: row 0 is skipped and rows 1 and 2
				' match lI. Row 4 then meets lI 3, so GetComponent returns False and the loop
				' ends. Without a component column, empty rows are simply skipped.
				Dim lGetComp As Boolean = Not lIsEmptyRow AndAlso GetComponent(lRowData, lCurRow, lRowNumber.Equals(lI))
				If lNoCompCol Then
					If lIsEmptyRow Then Continue While
				Else
					If Not lGetComp Then Exit While
				End If


				If GetValue(lRowData, lCurRow) Then
					' A fixed dilution from the referenced cell overrides the row's own dilution
					' column.
					lRowData.Dilution = If(mDilutionValue.HasValue, mDilutionValue, GetDilution(lCurRow, mDilutionColumn))
					lData.Add(lRowNumber, lRowData)
				End If
				' lI advances for each row that reaches this point, including rows whose value was
				' rejected, but not for skipped empty rows.
				lI += 1

			End While

			Return lResult
		End Function

		Friend Sub MapMeasurementRanges(lResult As SpreadSheetMeasurementRangesDTO, aSs As SpreadSheetDTO, aHelper As IUnilinkSpreadSheetMeasurementRangesHelper)
			If lResult Is Nothing OrElse lResult.Result Is Nothing Then Return
			Dim lSheet As WorkSheetDTO = aSs.Sheets.First()
			For Each lItem As KeyValuePair(Of Integer, FormattedValueDTO) In lResult.Result
				Dim lFV As FormattedValueDTO = lItem.Value
				If Not lFV.IsValid Then Continue For
				Dim lRow As Integer = lItem.Key
				' Keys are the row IDs produced by GetData. First throws if that row or its target
				' cell no longer exists.
				Dim lTargetCell As SheetCellDTO = lSheet.Rows.First(Function(x) x.ID.Equals(lRow)).Cells.First(Function(x) x.ID.Equals(mTargetColumn))


				aHelper.SetValues(lFV.StringValue, lFV.DecimalValue, lFV.RawValue, lRow, mTargetColumn)
				lTargetCell.ValueF = lFV.DecimalValue
				lTargetCell.ValueR = lFV.RawValue
			Next

		End Sub

	End Class
End Namespace

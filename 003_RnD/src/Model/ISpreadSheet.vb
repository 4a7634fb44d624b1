' A spreadsheet with an optional ID, the name of the active sheet, its worksheets, and decimal row
' and column counts.
Namespace Model
    Public Interface ISpreadSheet

        ReadOnly Property ID As Nullable(Of Decimal)
        ReadOnly Property ActiveSheet As String
        ReadOnly Property Sheets As List(Of ISpreadWorkSheet)
        ReadOnly Property RowsCount As Decimal
        ReadOnly Property ColumnsCount As Decimal

    End Interface
End Namespace

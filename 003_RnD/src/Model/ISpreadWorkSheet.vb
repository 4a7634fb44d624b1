' One worksheet of a spreadsheet: its name, active cell and selection as text, its rows, merged
' cells as strings, and optional frozen rows and columns and grid-line display.
Namespace Model
    Public Interface ISpreadWorkSheet

        ReadOnly Property SpreadSheetID As Decimal
        ReadOnly Property ID As Decimal
        Property ActiveCell As String
        Property Name As String
        Property Selection As String
        ReadOnly Property Rows As List(Of ISheetRow)
        ReadOnly Property MergedCells As List(Of String)
        Property FrozenColumns As Nullable(Of Decimal)
        Property FrozenRows As Nullable(Of Decimal)
        Property ShowGridLines As Nullable(Of Boolean)

    End Interface
End Namespace

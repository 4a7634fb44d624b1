' A worksheet row identified by spreadsheet, worksheet and row ids, with an optional height and
' the list of its cells.
Namespace Model
    Public Interface ISheetRow

        ReadOnly Property SpreadSheetID As Decimal
        ReadOnly Property WorkSheetID As Decimal
        ReadOnly Property ID As Decimal
        Property Height As Nullable(Of Decimal)
        ReadOnly Property Cells As List(Of ISheetCell)

    End Interface
End Namespace

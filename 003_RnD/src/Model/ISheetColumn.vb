' A worksheet column identified by spreadsheet, worksheet and column ids, with an optional width.
Namespace Model
    Public Interface ISheetColumn

        ReadOnly Property SpreadSheetID As Decimal
        ReadOnly Property WorkSheetID As Decimal
        ReadOnly Property ID As Decimal
        Property Width As Nullable(Of Decimal)

    End Interface
End Namespace

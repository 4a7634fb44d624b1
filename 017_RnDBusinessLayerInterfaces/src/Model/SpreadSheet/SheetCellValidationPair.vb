' Pairs one cell with its validation under a decimal cell id.
Namespace Model.SpreadSheet

    Public Class SheetCellValidationPair(Of TCell, TValidation)
        Public Cell As TCell
        Public Validation As TValidation

        Public CellId As Decimal


    End Class

End Namespace

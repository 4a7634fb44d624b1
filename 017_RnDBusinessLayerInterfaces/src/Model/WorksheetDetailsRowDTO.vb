' Identifies one worksheet row by worksheet, sample and row number; either id may be null.
Imports RnD.Common.Interfaces

Namespace Model
Public Class WorksheetDetailsRowDTO
    Inherits BaseDTO
    Property WorkSheetID As Nullable(Of Decimal)
    Property SampleID As Nullable(Of Decimal)
    Property RowNumber As Decimal
End Class

End Namespace

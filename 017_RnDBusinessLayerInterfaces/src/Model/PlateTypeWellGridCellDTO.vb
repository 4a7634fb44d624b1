' One plate well grid cell, located by row and column numbers, with its cell value and
' description.
Imports RnD.Common.Interfaces

Namespace Model

    Public Class PlateTypeWellGridCellDTO
        Inherits BaseDTO

        Public Sub New()
        End Sub

        Public Property RowNumber As Decimal
        Public Property ColumnNumber As Decimal

        Public Property Cell As Decimal
        Public Property CellDescription As String

    End Class

End Namespace

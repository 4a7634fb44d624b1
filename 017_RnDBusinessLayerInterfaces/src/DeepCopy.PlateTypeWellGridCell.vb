' Copies a plate well-grid cell, meaning its row and column numbers plus Cell and CellDescription,
' either into a new object or into an existing target.
Partial Public Class DeepCopy

    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.PlateTypeWellGridCellDTO) As BusinessLayer.Interfaces.Model.PlateTypeWellGridCellDTO
        If source Is Nothing Then Return Nothing
        Dim result As New BusinessLayer.Interfaces.Model.PlateTypeWellGridCellDTO With
                {
                    .RowNumber = source.RowNumber,
                    .ColumnNumber = source.ColumnNumber,
                    .Cell = source.Cell,
                    .CellDescription = source.CellDescription
                }
        Return result
    End Function
    ''' <summary>
    ''' Overwrites all four values on target and returns it. A ShouldBreak result or a null argument
    ''' returns Nothing and leaves target unchanged, so callers must not treat the return value as
    ''' target in those cases.
    ''' </summary>
    Public Shared Function Copy(source As BusinessLayer.Interfaces.Model.PlateTypeWellGridCellDTO, target As BusinessLayer.Interfaces.Model.PlateTypeWellGridCellDTO, ParamArray counter As Integer()) As BusinessLayer.Interfaces.Model.PlateTypeWellGridCellDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.RowNumber = source.RowNumber
        target.ColumnNumber = source.ColumnNumber
        target.Cell = source.Cell
        target.CellDescription = source.CellDescription
        Return target
    End Function
End Class

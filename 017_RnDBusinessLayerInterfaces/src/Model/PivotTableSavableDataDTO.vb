' Shapes pivot-table grid data for saving: the outer class closes the savable base over nested
' CellDTO and RowDTO, which derive from row and cell types nested in that same closed base.
Namespace Model
    Public Class PivotTableSavableDataDTO
        Inherits RnDSuiteGridSavableDataBaseDTO(Of PivotTableSavableDataDTO.CellDTO, PivotTableSavableDataDTO.RowDTO)

        Public Class RowDTO
            Inherits RnDSuiteGridSavableDataBaseDTO(Of CellDTO, RowDTO).RowBaseDTO(Of CellDTO)

            Public Property ParameterGroupId As Decimal

            Public Property ParameterId As Decimal

        End Class

        Public Class CellDTO
            Inherits RnDSuiteGridSavableDataBaseDTO(Of CellDTO, RowDTO).CellBaseDto

            ''' <summary>
            ''' These keys are not nullable, so they read 0 when unset; only NumericValue can be
            ''' Nothing.
            ''' </summary>
            Public Property ParameterGroupNode As Decimal
            Public Property ParameterNode As Decimal
            Public Property SampleId As Decimal
            Public Property NumericValue As Double?
        End Class

    End Class
End Namespace

' Grid result for comparing favorite materials: the grid base binds rows of
' MaterialFavoriteCompareRowDTO to cells of the nested MaterialFavoriteGridCellBaseDTO, which adds
' a min/max range. Each row names a material, level and formulation, with titles, a key, a type
' and gauger settings.
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid

Namespace FWB.Model
    Public Class MaterialFavoriteCompareDTO
        Inherits RnDSuiteGridDataBaseDTO(Of MaterialFavoriteCompareRowDTO.MaterialFavoriteGridCellBaseDTO, MaterialFavoriteCompareRowDTO)
    End Class

    Public Class MaterialFavoriteCompareRowDTO
        Inherits RnDSuiteGridDataRowBaseDTO(Of MaterialFavoriteCompareRowDTO.MaterialFavoriteGridCellBaseDTO)
        Public Property Type As String
        Public Property Title As String
        Public Property FieldTitle As String
        Public Property Key As String
        Public Property MaterialValue As String
        Public Property Level As Decimal
        Public Property Formulation As Decimal
        Public Property AsGauger As Global.RnD.Common.Enums.NullableBool
        Public Property GaugerType As String

        Public Class MaterialFavoriteGridCellBaseDTO : Inherits RnDSuiteGridDataCellBaseDTO
            Public Property MinMaxValues As MinMaxDTO
        End Class

        ''' <summary>
        ''' Both bounds are nullable, so either one may be missing independently of the other.
        ''' </summary>
        Public Class MinMaxDTO
            Public Property Min As Decimal?
            Public Property Max As Decimal?
        End Class
    End Class
End Namespace

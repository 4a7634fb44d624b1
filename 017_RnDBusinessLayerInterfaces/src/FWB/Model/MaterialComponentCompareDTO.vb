' Grid result for a component comparison: the generic grid base uses the shared base cells, and
' each row adds the component's id and short and long descriptions.
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid

Namespace FWB.Model
    Public Class MaterialComponentCompareDTO
        Inherits RnDSuiteGridDataBaseDTO(Of RnDSuiteGridDataCellBaseDTO, MaterialComponentCompareRowDTO)

    End Class

    Public Class MaterialComponentCompareRowDTO
        Inherits RnDSuiteGridDataRowBaseDTO(Of RnDSuiteGridDataCellBaseDTO)


        Public Property ComponentId As Decimal
        Public Property ShortDescription As String
        Public Property Description As String


    End Class
End Namespace

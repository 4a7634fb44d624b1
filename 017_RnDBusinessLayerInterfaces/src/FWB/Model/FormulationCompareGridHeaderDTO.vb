' Header of a formulation comparison grid: a list of the shared grid header cells, each extended
' with a comparison type.
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid

Namespace FWB.Model
    Public Class FormulationCompareGridHeaderDTO
        Public Property Cells As List(Of FormulationCompareGridHeaderCellDTO)
    End Class

    Public Class FormulationCompareGridHeaderCellDTO : Inherits RnDSuiteGridHeaderCellDTO
        Public ComparisonType As ComparisonType
    End Class
End Namespace

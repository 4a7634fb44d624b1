' Tree-list result of a formulation comparison: the generic base binds rows of
' MaterialCompareRowDTO to cells of MaterialCompareROwCellDTO, and Groupings lists the groupings
' applied to those rows.
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid

Namespace FWB.Model

    Public Class FormulationCompareResultsTreeListDTO
        Inherits RnDSuiteTreeListDataBaseDTO(Of MaterialCompareROwCellDTO, MaterialCompareRowDTO)


        Public Property Groupings As List(Of Grouping)
    End Class

    Public Class MaterialCompareRowDTO
        Inherits RnDSuiteTreeListDataRowBaseDTO(Of MaterialCompareROwCellDTO)

        Public Property Material As String
        Public Property Description As String
        Public Property Level As Decimal
        Public Property UniqueHierarchyId As String
        Public Property Grouping As String

        Public Property Format As String


    End Class


    Public Class MaterialCompareROwCellDTO
        Inherits RnDSuiteGridDataCellBaseDTO

        ''' <summary>
        ''' Cells carry their own Format alongside the row's Format property.
        ''' </summary>
        Public Property Format As String
    End Class
End Namespace

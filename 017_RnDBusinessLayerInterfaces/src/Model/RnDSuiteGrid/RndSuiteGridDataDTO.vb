' Generic base shapes for grid and tree-list data: each cell holds a value and a status, each row
' maps column keys to cells, and the outer DTO pairs a row list with a Total count. Grid rows
' carry sequence and order numbers, while tree-list rows carry an Id and an optional ParentId that
' form the hierarchy.
Imports RnD.Common.Enums
Namespace Model.RnDSuiteGrid
Public Class RnDSuiteGridDataCellBaseDTO

    Public Property Value As Object

    Public Property Status As RnDSuiteGridCellStatus

End Class

Public Class RnDSuiteGridDataBaseDTO(Of TCell As RnDSuiteGridDataCellBaseDTO, TRow As RnDSuiteGridDataRowBaseDTO(Of TCell))

    Public Property Total As Integer

    Public Property Rows As List(Of TRow)

End Class

Public Class RnDSuiteTreeListDataBaseDTO(Of TCell As RnDSuiteGridDataCellBaseDTO, TRow As RnDSuiteTreeListDataRowBaseDTO(Of TCell))

    Public Property Total As Integer

    Public Property Rows As List(Of TRow)

End Class

Public Class RnDSuiteGridDataRowBaseDTO(Of TCell As RnDSuiteGridDataCellBaseDTO)

    Public Property RowSeqNumber As Integer

    Public Property RowOrderNumber As Integer

    Public Property Cells As Dictionary(Of String, TCell)

End Class

Public Class RnDSuiteTreeListDataRowBaseDTO(Of TCell As RnDSuiteGridDataCellBaseDTO)

    Public Property Id As Integer

    Public Property ParentId As Integer?

    Public Property Cells As Dictionary(Of String, TCell)

End Class
End Namespace

' Describes column headers for grid, tree-list comparison, matrix and pivot table views. Each
' header holds a list of cells, and a cell names its data object, says whether it is editable, and
' carries a style, a hidden flag and a display width. Grid cells list their caption rows as plain
' strings, pivot cells use structured rows with a caption, a displayed value and a format, and a
' matrix header wraps a grid header as its columns.
Imports RnD.Common.Enums

Namespace Model.RnDSuiteGrid
Public Class RnDSuiteGridHeaderCellDTO

    Public Property DataObject As String

    Public Property Editable As Boolean

    Public Property CellRows As List(Of String)

    Public Property Style As String

    Public Property Hidden As NullableBool

    Public Property DisplayWidth As Decimal?

    ''' <summary>
    ''' Defaults to True, so formatting applies unless a caller turns it off.
    ''' </summary>
    Public Property ShouldApplyFormat As Boolean = True

End Class

Public Class RndSuitePivotTableHeaderCellRowsDTO

    Public Property LYPropertyCaption As String

    Public Property DisplayedValue As String

    Public Property FormatValue As String

End Class

Public Class RndSuiteTreeListCompareHeaderCellDTO
    Inherits RnDSuiteGridHeaderCellDTO

    Public Property DataObjectId As Decimal?

End Class

Public Class RndSuitePivotTableHeaderCellDTO

    Public Property DataObject As String

    Public Property Editable As Boolean

    Public Property CellRows As List(Of RndSuitePivotTableHeaderCellRowsDTO)

    Public Property Style As String

    Public Property Hidden As NullableBool

    Public Property DisplayWidth As Decimal?

End Class

Public Class RnDSuiteGridHeaderDTO

    Public Property Cells As List(Of RnDSuiteGridHeaderCellDTO)

End Class

Public Class RnDSuiteTreeListCompareHeaderDTO

    Public Property Cells As List(Of RndSuiteTreeListCompareHeaderCellDTO)

End Class

Public Class RnDSuiteMatrixHeaderDTO

    Public Property Columns As RnDSuiteGridHeaderDTO

End Class

Public Class RnDSuitePivotTableHeaderDTO

    Public Property Cells As List(Of RndSuitePivotTableHeaderCellDTO)

End Class

End Namespace

' Models one worksheet of a spreadsheet: its name, its view state (active cell, selection, merged
' cells, frozen panes and grid lines), and the columns and rows under it. The generic interface
' makes RndvSpreadSheetOp the parent and RndvSpreadSheetOpColumn and RndvSpreadSheetOpRow the
' children, and RndvSpreadSheetOpRow points back through RndvSpreadSheetWs.
Imports RnD.Common
Imports RnD.Common.Interfaces

Public Class RndvSpreadSheetOpWs : Inherits BaseEntity
    Implements IEntity, ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow)

    ''' <summary>
    ''' Creates both child collections empty, so columns and rows can be added to a new worksheet
    ''' without a Nothing check.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.RndvSpreadSheetCol = New HashSet(Of RndvSpreadSheetOpColumn)
        Me.RndvSpreadSheetRow = New HashSet(Of RndvSpreadSheetOpRow)
    End Sub

    ''' <summary>
    ''' ACTIVE_CELL, SELECTION and MERGED_CELLS are kept as plain strings, and this class neither
    ''' parses nor checks their format.
    ''' </summary>
    Public Property ACTIVE_CELL As String Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp,
                                                    RndvSpreadSheetOpColumn,
                                                    RndvSpreadSheetOpRow).ACTIVE_CELL
    Public Overloads Property SS_ID As Decimal Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).SS_ID
    Public Overloads Property ID As Decimal Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).ID
    Public Property NAME As String Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).NAME
    Public Property SELECTION As String Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).SELECTION
    Public Property MERGED_CELLS As String Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).MERGED_CELLS
    ''' <summary>
    ''' Nullable, so a worksheet with no frozen columns or rows can store Nothing instead of a
    ''' count.
    ''' </summary>
    Public Property FROZEN_COLUMNS As Decimal? Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).FROZEN_COLUMNS
    Public Property FROZEN_ROWS As Decimal? Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).FROZEN_ROWS
    ''' <summary>
    ''' Stored as String rather than Boolean, so the text passes through unchanged.
    ''' </summary>
    Public Property SHOW_GRID_LINES As String Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).SHOW_GRID_LINES

    ''' <summary>
    ''' Overridable navigation properties let Entity Framework proxies load the parent, columns and
    ''' rows lazily.
    ''' </summary>
    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetOp Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).RndvSpreadSheet
    Public Overridable Property RndvSpreadSheetCol As ICollection(Of RndvSpreadSheetOpColumn) Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).RndvSpreadSheetCol
    Public Overridable Property RndvSpreadSheetRow As ICollection(Of RndvSpreadSheetOpRow) Implements ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetOp, RndvSpreadSheetOpColumn, RndvSpreadSheetOpRow).RndvSpreadSheetRow

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

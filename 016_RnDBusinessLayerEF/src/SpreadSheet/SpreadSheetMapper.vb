' Converts spreadsheet storage entities, which are reached only through their interfaces, to and
' from the DTOs, level by level: spreadsheet, worksheet, column, row, cell, named value and cell
' validation. Reading maps build a new DTO and leave its child lists empty. Writing maps fill the
' entity passed in, or a new T, and return it, so one call serves both a fresh insert and an
' update of a loaded row. Stored flags are strings, either "1", "0" or Nothing, and become
' Booleans. Their defaults are paired so that an unset column reads back as the DTO default and is
' written back as unset. Sizes go through SpreadSheetBase.NormalizeDecimal on the way in, while
' entity-to-entity copies move stored values across unchanged.
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common.Interfaces
Namespace SpreadSheet
    ''' <summary>
    ''' Overloads are chosen by argument type. In the generic writing maps, T appears only in the
    ''' optional target and the return type. A call that passes only the DTO therefore cannot infer
    ''' T and must name it, as in Map(Of SomeEntity)(dto).
    ''' </summary>
    Public Class SpreadSheetMapper
#Region "Large variant maps"

        Public Shared Function Map(aSpreadSheet As ISpreadSheetEntity) As SpreadSheetDTO
            ' Only the ID, the active sheet and the size are read. The measurement range columns
            ' that the writing map stores are not read back here, so Custom.MeasurementRanges
            ' stays unset. Sheets and Names start empty, and this map adds no children.
            Return New SpreadSheetDTO With {.ID = aSpreadSheet.ID,
                           .ActiveSheet = aSpreadSheet.ACTIVE_SHEET,
                           .Custom = New SpreadSheetCustomDTO With {
                                        .Rows = aSpreadSheet.ROWS,
                                        .Columns = aSpreadSheet.COLUMNS
                                        },
                           .Sheets = New List(Of WorkSheetDTO),
                           .Names = New List(Of SpreadsheetNameDTO)
                               }
        End Function

        ''' <summary>
        ''' With no target given, a new T is created; otherwise the given entity is overwritten
        ''' field by field and the same instance is returned.
        ''' </summary>
        Public Shared Function Map(Of T As {New, ISpreadSheetEntity})(aSpreadSheet As SpreadSheetDTO, Optional aSs As T = Nothing) As T
            If aSs Is Nothing Then
                aSs = New T()
            End If
            ' ID.Value throws InvalidOperationException when the DTO's nullable ID has no value,
            ' so the DTO must carry an ID before it is mapped.
            aSs.ID = aSpreadSheet.ID.Value
            aSs.ACTIVE_SHEET = aSpreadSheet.ActiveSheet
            ' When Custom is Nothing, ROWS, COLUMNS and the measurement fields are not touched: an
            ' existing entity keeps its old values and a new one keeps the type's defaults.
            If aSpreadSheet.Custom IsNot Nothing Then
                With aSpreadSheet.Custom
                    aSs.ROWS = .Rows
                    aSs.COLUMNS = .Columns
                    ' Without MeasurementRanges, only the size is written and the seven
                    ' measurement columns keep their previous values.
                    If .MeasurementRanges IsNot Nothing Then
                        aSs.COMP_COL = .MeasurementRanges.ComponentColumn
                        aSs.COMP_ID = .MeasurementRanges.Component
                        aSs.COMP_TP = .MeasurementRanges.ComponentType
                        aSs.DILUTION = .MeasurementRanges.Dilution
                        aSs.DILUTION_TP = .MeasurementRanges.DilutionType
                        ' Headers are stored as "1" and their absence as Nothing, never as "0".
                        aSs.HEADER = If(.MeasurementRanges.HasHeaders, "1", Nothing)
                        aSs.TARGET_COL = .MeasurementRanges.Target
                    End If
                End With
            End If
            Return aSs
        End Function

        Public Shared Function Map(aSsWs As ISpreadSheetWorkSheetEntity) As WorkSheetDTO
            ' Grid lines read as shown when SHOW_GRID_LINES is Nothing or "1"; any other stored
            ' value, such as "0", reads as hidden. Columns and Rows start empty.
            Return New WorkSheetDTO With {
                .SpreadSheetID = aSsWs.SS_ID,
                .ID = aSsWs.ID,
                .ActiveCell = aSsWs.ACTIVE_CELL,
                .Name = aSsWs.NAME,
                .Selection = aSsWs.SELECTION,
                .MergedCells = SpreadSheetBase.GetMergedCells(aSsWs.MERGED_CELLS),
                .FrozenColumns = aSsWs.FROZEN_COLUMNS,
                .FrozenRows = aSsWs.FROZEN_ROWS,
                .ShowGridLines = aSsWs.SHOW_GRID_LINES Is Nothing OrElse aSsWs.SHOW_GRID_LINES.Equals("1"),
                .Columns = New List(Of SheetColumnDTO),
                .Rows = New List(Of SheetRowDTO)
             }
        End Function

        ''' <summary>
        ''' Each worksheet field is overwritten, including SS_ID, so the DTO's spreadsheet ID
        ''' decides which spreadsheet the entity belongs to.
        ''' </summary>
        Public Shared Function Map(Of T As {New, ISpreadSheetWorkSheetEntity})(aSsWs As WorkSheetDTO, Optional aWorkSheet As T = Nothing) As T
            If aWorkSheet Is Nothing Then
                aWorkSheet = New T()
            End If
            aWorkSheet.SS_ID = aSsWs.SpreadSheetID
            aWorkSheet.ID = aSsWs.ID
            aWorkSheet.ACTIVE_CELL = aSsWs.ActiveCell
            aWorkSheet.NAME = aSsWs.Name
            aWorkSheet.SELECTION = aSsWs.Selection
            ' The GetMergedCells overload that takes the DTO's merged-cell value turns it back
            ' into the stored form that the reading map decodes.
            aWorkSheet.MERGED_CELLS = SpreadSheetBase.GetMergedCells(aSsWs.MergedCells)
            aWorkSheet.FROZEN_COLUMNS = aSsWs.FrozenColumns
            aWorkSheet.FROZEN_ROWS = aSsWs.FrozenRows
            ' True or an unset value stores Nothing. Only False stores "0", which the reading map
            ' turns back into hidden grid lines.
            aWorkSheet.SHOW_GRID_LINES = If(aSsWs.ShowGridLines.GetValueOrDefault(True), Nothing, "0")
            Return aWorkSheet
        End Function


        ''' <summary>
        ''' Copies one stored worksheet into another, with T inferred from the target when one is
        ''' passed. SS_ID is not copied, so the target keeps the spreadsheet ID it already had. A
        ''' new T keeps its default SS_ID. MERGED_CELLS and SHOW_GRID_LINES move across as raw
        ''' stored values.
        ''' </summary>
        Public Shared Function Map(Of T As {ISpreadSheetWorkSheetEntity, New})(aSsWs As ISpreadSheetWorkSheetEntity, Optional aWorkSheet As T = Nothing) As T
            If aWorkSheet Is Nothing Then
                aWorkSheet = New T
            End If
            aWorkSheet.ID = aSsWs.ID
            aWorkSheet.ACTIVE_CELL = aSsWs.ACTIVE_CELL
            aWorkSheet.NAME = aSsWs.NAME
            aWorkSheet.SELECTION = aSsWs.SELECTION
            aWorkSheet.MERGED_CELLS = aSsWs.MERGED_CELLS
            aWorkSheet.FROZEN_COLUMNS = aSsWs.FROZEN_COLUMNS
            aWorkSheet.FROZEN_ROWS = aSsWs.FROZEN_ROWS
            aWorkSheet.SHOW_GRID_LINES = aSsWs.SHOW_GRID_LINES
            Return aWorkSheet
        End Function

        Public Shared Function Map(aSsCol As ISpreadSheetColumn) As SheetColumnDTO
            ' Width is copied without normalization; only the writing map below normalizes it.
            Return New SheetColumnDTO With {.SpreadSheetID = aSsCol.SS_ID, .WorkSheetID = aSsCol.WS_ID, .ID = aSsCol.ID, .Width = aSsCol.WIDTH}
        End Function

        Public Shared Function Map(Of T As {New, ISpreadSheetColumn})(aSsCol As SheetColumnDTO, Optional aColumn As T = Nothing) As T
            If aColumn Is Nothing Then
                aColumn = New T()
            End If
            aColumn.SS_ID = aSsCol.SpreadSheetID
            aColumn.WS_ID = aSsCol.WorkSheetID
            aColumn.ID = aSsCol.ID
            ' Width passes through SpreadSheetBase.NormalizeDecimal with argument 4, the same call
            ' row height uses; font size uses 0.
            aColumn.WIDTH = SpreadSheetBase.NormalizeDecimal(aSsCol.Width, 4)
            Return aColumn
        End Function

        Public Shared Function Map(Of T As {New, ISpreadSheetColumn})(aSsCol As ISpreadSheetColumn, Optional aCol As T = Nothing) As T
            If aCol Is Nothing Then
                aCol = New T
            End If

            ' SS_ID is not copied, so the target column stays under its own spreadsheet while
            ' taking the source's worksheet ID, column ID and width.
            aCol.WS_ID = aSsCol.WS_ID
            aCol.ID = aSsCol.ID
            aCol.WIDTH = aSsCol.WIDTH
            Return aCol
        End Function

        Public Shared Function Map(aSsRow As ISpreadSheetRow) As SheetRowDTO
            ' Cells starts empty; cells are mapped one at a time by the cell overload.
            Return New SheetRowDTO With {.SpreadSheetID = aSsRow.SS_ID, .WorkSheetID = aSsRow.WS_ID, .ID = aSsRow.ID, .Height = aSsRow.HEIGHT, .Cells = New List(Of SheetCellDTO)
                                   }
        End Function

        Public Shared Function Map(Of T As {New, ISpreadSheetRow})(aSsRow As SheetRowDTO, Optional aRow As T = Nothing) As T
            If aRow Is Nothing Then
                aRow = New T()
            End If
            aRow.SS_ID = aSsRow.SpreadSheetID
            aRow.WS_ID = aSsRow.WorkSheetID
            aRow.ID = aSsRow.ID
            ' Height is normalized exactly as column width is, with argument 4.
            aRow.HEIGHT = SpreadSheetBase.NormalizeDecimal(aSsRow.Height, 4)
            Return aRow
        End Function

        Public Shared Function Map(Of T As {New, ISpreadSheetRow})(aSsRow As ISpreadSheetRow, Optional aRow As T = Nothing) As T
            If aRow Is Nothing Then
                aRow = New T()
            End If
            ' As with columns, SS_ID is left on the target while WS_ID, ID and HEIGHT come from
            ' the source.
            aRow.WS_ID = aSsRow.WS_ID
            aRow.ID = aSsRow.ID
            aRow.HEIGHT = aSsRow.HEIGHT
            Return aRow
        End Function

        Public Shared Function Map(lSsCell As ISpreadSheetCell) As SheetCellDTO
            Dim lValidation As SheetCellDTO = New SheetCellDTO
            lValidation.SpreadSheetID = lSsCell.SS_ID
            lValidation.WorkSheetID = lSsCell.WS_ID
            lValidation.SheetRowID = lSsCell.ROW_ID
            lValidation.ID = lSsCell.ID
            lValidation.Background = lSsCell.BACKGROUND
            ' Bold, Italic, Underline and Wrap are True only for a stored "1"; Nothing, "0" or any
            ' other text reads as False.
            lValidation.Bold = lSsCell.BOLD IsNot Nothing AndAlso (lSsCell.BOLD.Equals("1"))
            lValidation.Color = lSsCell.COLOR
            lValidation.Editor = lSsCell.EDITOR
            ' Enable takes the opposite default from the other flags: Nothing or "1" gives True,
            ' so only an explicit other value such as "0" disables the cell.
            lValidation.Enable = lSsCell.ENABLE Is Nothing OrElse lSsCell.ENABLE.Equals("1")
            lValidation.FontFamily = lSsCell.FONT
            lValidation.FontSize = lSsCell.FONT_SIZE
            lValidation.Format = lSsCell.FORMAT
            lValidation.Formula = lSsCell.FORMULA
            lValidation.Italic = lSsCell.ITALIC IsNot Nothing AndAlso lSsCell.ITALIC.Equals("1")
            lValidation.Link = lSsCell.LINK
            lValidation.TextAlign = lSsCell.TEXT_ALIGN
            lValidation.Underline = lSsCell.UNDERLINE IsNot Nothing AndAlso lSsCell.UNDERLINE.Equals("1")
            lValidation.Value = lSsCell.VALUE
            lValidation.VerticalAlign = lSsCell.VERTICAL_ALIGN
            lValidation.Wrap = lSsCell.WRAP IsNot Nothing AndAlso lSsCell.WRAP.Equals("1")

            ' A side gets a BorderStyleDTO when either its color or its size is present. For
            ' example, a null color with size 2 still yields a border of size 2 with no color.
            ' When both are missing the side stays unset, which the writing map turns back into
            ' cleared columns.
            If lSsCell.BORDER_BOTTOM_COLOR IsNot Nothing OrElse lSsCell.BORDER_BOTTOM_SIZE.HasValue Then
                lValidation.BorderBottom = New BorderStyleDTO With {
                    .Color = lSsCell.BORDER_BOTTOM_COLOR,
                    .Size = lSsCell.BORDER_BOTTOM_SIZE
                }
            End If

            If lSsCell.BORDER_LEFT_COLOR IsNot Nothing OrElse lSsCell.BORDER_LEFT_SIZE.HasValue Then

                lValidation.BorderLeft = New BorderStyleDTO With {
                    .Color = lSsCell.BORDER_LEFT_COLOR,
                    .Size = lSsCell.BORDER_LEFT_SIZE
                }
            End If
            If lSsCell.BORDER_RIGHT_COLOR IsNot Nothing OrElse lSsCell.BORDER_RIGHT_SIZE.HasValue Then

                lValidation.BorderRight = New BorderStyleDTO With {
                    .Color = lSsCell.BORDER_RIGHT_COLOR,
                    .Size = lSsCell.BORDER_RIGHT_SIZE
                }
            End If
            If lSsCell.BORDER_TOP_COLOR IsNot Nothing OrElse lSsCell.BORDER_TOP_SIZE.HasValue Then

                lValidation.BorderTop = New BorderStyleDTO With {
                    .Color = lSsCell.BORDER_TOP_COLOR,
                    .Size = lSsCell.BORDER_TOP_SIZE
                }
            End If

            Return lValidation
        End Function

        ''' <summary>
        ''' Copies the name, its value and its spreadsheet ID into a new DTO; the constraint also
        ''' requires T to be creatable, though no instance is created here.
        ''' </summary>
        Friend Shared Function Map(Of TSpreadSheetName As {New, ISpreadSheetName})(ssName As TSpreadSheetName) As SpreadsheetNameDTO
            Return New SpreadsheetNameDTO With {
                .Name = ssName.Name,
                .Value = ssName.Value,
                .SpreadSheetID = ssName.SS_ID
            }
        End Function

        ''' <summary>
        ''' Inverse of the cell reading map: every cell field is overwritten, including the position
        ''' IDs SS_ID, WS_ID and ROW_ID.
        ''' </summary>
        Public Shared Function Map(Of T As {New, ISpreadSheetCell})(lSsCell As SheetCellDTO, Optional aCell As T = Nothing) As T
            If aCell Is Nothing Then
                aCell = New T()
            End If
            aCell.SS_ID = lSsCell.SpreadSheetID
            aCell.WS_ID = lSsCell.WorkSheetID
            aCell.ROW_ID = lSsCell.SheetRowID
            aCell.ID = lSsCell.ID
            aCell.BACKGROUND = lSsCell.Background
            ' An unset or False flag stores Nothing and True stores "1". For example, a stored "1"
            ' reads as True and is written back as "1", while a stored "0" reads as False and
            ' comes back as Nothing.
            aCell.BOLD = If(lSsCell.Bold.GetValueOrDefault(), "1", Nothing)
            aCell.COLOR = lSsCell.Color
            aCell.EDITOR = lSsCell.Editor
            ' True or unset stores Nothing and False stores "0", so a stored "1" reads as True and
            ' is written back as Nothing, which still reads as enabled.
            aCell.ENABLE = If(lSsCell.Enable.GetValueOrDefault(True), Nothing, "0")
            aCell.FONT = lSsCell.FontFamily
            ' Font size is normalized with argument 0, unlike widths and heights, which use 4.
            aCell.FONT_SIZE = SpreadSheetBase.NormalizeDecimal(lSsCell.FontSize, 0)
            aCell.FORMAT = lSsCell.Format
            aCell.FORMULA = lSsCell.Formula
            aCell.ITALIC = If(lSsCell.Italic.GetValueOrDefault(), "1", Nothing)
            aCell.LINK = lSsCell.Link
            aCell.TEXT_ALIGN = lSsCell.TextAlign
            aCell.UNDERLINE = If(lSsCell.Underline.GetValueOrDefault(), "1", Nothing)
            aCell.VALUE = lSsCell.Value
            aCell.VERTICAL_ALIGN = lSsCell.VerticalAlign
            aCell.WRAP = If(lSsCell.Wrap.GetValueOrDefault(), "1", Nothing)
            ' The Else branches matter when updating a loaded entity. A border missing from the
            ' DTO must clear both of its columns, or the old border would survive the save and
            ' reappear on the next read.
            If lSsCell.BorderBottom IsNot Nothing Then
                aCell.BORDER_BOTTOM_COLOR = lSsCell.BorderBottom.Color
                aCell.BORDER_BOTTOM_SIZE = lSsCell.BorderBottom.Size
            Else
                aCell.BORDER_BOTTOM_COLOR = Nothing
                aCell.BORDER_BOTTOM_SIZE = Nothing
            End If

            If lSsCell.BorderLeft IsNot Nothing Then
                aCell.BORDER_LEFT_COLOR = lSsCell.BorderLeft.Color
                aCell.BORDER_LEFT_SIZE = lSsCell.BorderLeft.Size
            Else
                aCell.BORDER_LEFT_COLOR = Nothing
                aCell.BORDER_LEFT_SIZE = Nothing

            End If

            If lSsCell.BorderRight IsNot Nothing Then
                aCell.BORDER_RIGHT_COLOR = lSsCell.BorderRight.Color
                aCell.BORDER_RIGHT_SIZE = lSsCell.BorderRight.Size
            Else
                aCell.BORDER_RIGHT_COLOR = Nothing
                aCell.BORDER_RIGHT_SIZE = Nothing

            End If

            If lSsCell.BorderTop IsNot Nothing Then
                aCell.BORDER_TOP_COLOR = lSsCell.BorderTop.Color
                aCell.BORDER_TOP_SIZE = lSsCell.BorderTop.Size
            Else
                aCell.BORDER_TOP_COLOR = Nothing
                aCell.BORDER_TOP_SIZE = Nothing
            End If
            Return aCell
        End Function

        ''' <summary>
        ''' Writes the name, value and spreadsheet ID onto the given entity or a new T, mirroring
        ''' the name reading map.
        ''' </summary>
        Friend Shared Function Map(Of T As {New, ISpreadSheetName})(aSpreadSheetName As SpreadsheetNameDTO, Optional aName As T = Nothing) As T
            If aName Is Nothing Then
                aName = New T()
            End If
            aName.Name = aSpreadSheetName.Name
            aName.Value = aSpreadSheetName.Value
            aName.SS_ID = aSpreadSheetName.SpreadSheetID
            Return aName
        End Function

        Public Shared Function Map(aSsCellValidation As ISpreadSheetCellValidation) As SheetCellValidationDTO
            ' AllowNulls and ShowButton are True only for a stored "1"; every other field is
            ' copied across as it is.
            Return New SheetCellValidationDTO With {.SpreadSheetID = aSsCellValidation.SS_ID,
                   .WorkSheetID = aSsCellValidation.WS_ID,
                   .SheetRowID = aSsCellValidation.ROW_ID,
                   .ID = aSsCellValidation.ID,
                   .AllowNulls = aSsCellValidation.ALLOW_NULLS IsNot Nothing _
                                    AndAlso aSsCellValidation.ALLOW_NULLS.Equals("1"),
                   .ComparerType = aSsCellValidation.COMPARER_TYPE,
                   .DataType = aSsCellValidation.DATA_TYPE,
                   .From = aSsCellValidation.FROM,
                   .To = aSsCellValidation.TO,
                   .MessageTemplate = aSsCellValidation.MESSAGE_TEMPLATE,
                   .TitleTemplate = aSsCellValidation.TITLE_TEMPLATE,
                   .ShowButton = aSsCellValidation.SHOW_BUTTON IsNot Nothing _
                                    AndAlso aSsCellValidation.SHOW_BUTTON.Equals("1"),
                   .Type = aSsCellValidation.TYPE
                   }
        End Function

        ''' <summary>
        ''' Map validation data
        ''' </summary>
        ''' <param name="aSsCellValidation">source dto</param>
        ''' <param name="aValidation">entity to fill</param>
        Public Shared Function Map(Of T As {New, ISpreadSheetCellValidation})(aSsCellValidation As SheetCellValidationDTO,
                                         Optional aValidation As T = Nothing) As T
            ' Every validation field is overwritten, including the position IDs, so the DTO fully
            ' decides the stored validation.
            If aValidation Is Nothing Then
                aValidation = New T()
            End If
            aValidation.SS_ID = aSsCellValidation.SpreadSheetID
            aValidation.WS_ID = aSsCellValidation.WorkSheetID
            aValidation.ROW_ID = aSsCellValidation.SheetRowID
            aValidation.ID = aSsCellValidation.ID
            ' True stores "1", and False or unset stores Nothing. A stored "0" therefore reads as
            ' False and is written back as Nothing.
            aValidation.ALLOW_NULLS = If(aSsCellValidation.AllowNulls.GetValueOrDefault(), "1", Nothing)
            aValidation.COMPARER_TYPE = aSsCellValidation.ComparerType
            aValidation.DATA_TYPE = aSsCellValidation.DataType
            aValidation.FROM = aSsCellValidation.From
            aValidation.TO = aSsCellValidation.To
            aValidation.MESSAGE_TEMPLATE = aSsCellValidation.MessageTemplate
            aValidation.TITLE_TEMPLATE = aSsCellValidation.TitleTemplate
            aValidation.SHOW_BUTTON = If(aSsCellValidation.ShowButton.GetValueOrDefault(), "1", Nothing)
            aValidation.TYPE = aSsCellValidation.Type
            Return aValidation
        End Function

#End Region

        ''' <summary>
        ''' Copies the formatting and content of one stored cell onto another, with T inferred from
        ''' the target when one is passed. Values are copied raw: flags keep their stored strings
        ''' and FONT_SIZE is not normalized.
        ''' </summary>
        Public Shared Function MapProperties(Of T As {New, ISpreadSheetCell})(aSource As ISpreadSheetCell,
                                       Optional aTarget As T = Nothing) As T
            If aTarget Is Nothing Then
                aTarget = New T()
            End If
            aTarget.BACKGROUND = aSource.BACKGROUND
            aTarget.BOLD = aSource.BOLD
            aTarget.BORDER_BOTTOM_SIZE = aSource.BORDER_BOTTOM_SIZE
            aTarget.BORDER_BOTTOM_COLOR = aSource.BORDER_BOTTOM_COLOR
            aTarget.BORDER_LEFT_SIZE = aSource.BORDER_LEFT_SIZE
            aTarget.BORDER_LEFT_COLOR = aSource.BORDER_LEFT_COLOR
            aTarget.BORDER_TOP_COLOR = aSource.BORDER_TOP_COLOR
            aTarget.BORDER_TOP_SIZE = aSource.BORDER_TOP_SIZE
            aTarget.BORDER_RIGHT_COLOR = aSource.BORDER_RIGHT_COLOR
            aTarget.BORDER_RIGHT_SIZE = aSource.BORDER_RIGHT_SIZE
            aTarget.COLOR = aSource.COLOR
            aTarget.EDITOR = aSource.EDITOR
            aTarget.ENABLE = aSource.ENABLE
            aTarget.FONT = aSource.FONT
            aTarget.FONT_SIZE = aSource.FONT_SIZE
            aTarget.FORMAT = aSource.FORMAT
            aTarget.FORMULA = aSource.FORMULA
            aTarget.ITALIC = aSource.ITALIC
            aTarget.LINK = aSource.LINK
            aTarget.TEXT_ALIGN = aSource.TEXT_ALIGN
            aTarget.UNDERLINE = aSource.UNDERLINE
            aTarget.VALUE = aSource.VALUE
            aTarget.VERTICAL_ALIGN = aSource.VERTICAL_ALIGN
            aTarget.WRAP = aSource.WRAP
            ' ID is copied, but SS_ID, WS_ID and ROW_ID are not, so the target keeps the worksheet
            ' and row it already belongs to.
            aTarget.ID = aSource.ID
            Return aTarget
        End Function
    End Class
End Namespace

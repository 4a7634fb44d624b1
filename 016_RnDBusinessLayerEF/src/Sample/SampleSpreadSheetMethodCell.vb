' Maps the spreadsheets attached to a sample method cell between DTOs and entity rows, plugging
' method-cell keys and values into the shared OperationalSpreadSheetBase workflow. Create and
' AddOrUpdate build a link entity keyed on SC, PG, PGNODE, PA, PANODE, ME, MENODE and CELL and
' pass it to AddOrUpdateInternal. The overridden members supply the cell-specific steps: stamping
' keys on cells, mapping the extra VALUE_F and VALUE_R columns, adding cells to rows, replacing
' links and removing rows or cells. Reading goes the other way: the DTO overrides add
' measurement-range settings and the same two values to what the base builds. SetCell and SetCells
' forward edits on a header's spreadsheet to the base.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Properties
Imports RnD.BusinessLayer.EF.SampleLayout
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
    ''' <summary>
    ''' Binds the base class to RndvScMeCell, RndvScMeCellSpreadSheet and
    ''' RndvScMeCellSpreadSheetCell, so all shared spreadsheet logic runs against the method-cell
    ''' tables.
    ''' </summary>
    Public Class SampleSpreadSheetMethodCell
        Inherits OperationalSpreadSheetBase(Of RndvScMeCell, RndvScMeCellSpreadSheet, RndvScMeCellSpreadSheetCell)
        Implements ISampleSpreadSheetMethodCell

#Region " Constructors "

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region " BL "

#Region " Spreadsheet Row "

        ''' <summary>
        ''' Shared, so the expression is built once for the type. From a worksheet it yields each
        ''' row's collection of method-cell sheet cells, so the result is a sequence of collections
        ''' rather than one flat list.
        ''' </summary>
        Private Shared ReadOnly mSelector As Expression(Of Func(Of RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of RndvScMeCellSpreadSheetCell)))) = Function(x) x.RndvSpreadSheetRow.Select(Function(y) y.RndvScMeCellSpreadSheetCell)
        Protected Overrides Function GetSelector() As Expression(Of Func(Of RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of RndvScMeCellSpreadSheetCell))))
            Return mSelector
        End Function

        ''' <summary>
        ''' Does nothing when the DTO is Nothing. The DTO ID is cleared, so the link carries no
        ''' existing sheet ID. All eight keys are copied one to one from the parent entity.
        ''' </summary>
        Friend Overloads Sub Create(aSpreadSheet As SpreadSheetDTO, aParent As RndvScMeCell)
            If aSpreadSheet IsNot Nothing Then
                aSpreadSheet.ID = Nothing

                Dim lParentLink As New RndvScMeCellSpreadSheet With {
                        .SC = aParent.SC,
                        .PG = aParent.PG,
                        .PGNODE = aParent.PGNODE,
                        .PA = aParent.PA,
                        .PANODE = aParent.PANODE,
                        .ME = aParent.ME,
                        .MENODE = aParent.MENODE,
                        .CELL = aParent.CELL
                        }
                AddOrUpdateInternal(aSpreadSheet, lParentLink, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Same steps as the entity overload, but the keys come from a stub whose properties are
        ''' read through Value. The stub's Cell supplies CELL.
        ''' </summary>
        Friend Overloads Sub Create(aSpreadSheet As SpreadSheetDTO, aParent As MethodCellStub)
            If aSpreadSheet IsNot Nothing Then
                aSpreadSheet.ID = Nothing

                Dim lParentLink As New RndvScMeCellSpreadSheet With {
                        .SC = aParent.SampleId.Value,
                        .PG = aParent.ParameterGroup.Value,
                        .PGNODE = aParent.ParameterGroupNode.Value,
                        .PA = aParent.Parameter.Value,
                        .PANODE = aParent.ParameterNode.Value,
                        .ME = aParent.Method.Value,
                        .MENODE = aParent.MethodNode.Value,
                        .CELL = aParent.Cell.Value
                        }
                AddOrUpdateInternal(aSpreadSheet, lParentLink, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Unlike Create, this keeps the DTO's ID on the link, using the type's default when the
        ''' DTO has none, so an existing sheet can be matched. The header's CellId supplies CELL.
        ''' </summary>
        Friend Overloads Sub AddOrUpdate(aSpreadSheet As SpreadSheetDTO, aParent As MethodCellHeaderDTO)
            If aSpreadSheet IsNot Nothing Then
                Dim lParentLink As New RndvScMeCellSpreadSheet With {
                        .ID = aSpreadSheet.ID.GetValueOrDefault,
                        .SC = aParent.SampleId.Value,
                        .PG = aParent.ParameterGroup.Value,
                        .PGNODE = aParent.ParameterGroupNode.Value,
                        .PA = aParent.Parameter.Value,
                        .PANODE = aParent.ParameterNode.Value,
                        .ME = aParent.Method.Value,
                        .MENODE = aParent.MethodNode.Value,
                        .CELL = aParent.CellId.Value
                        }
                AddOrUpdateInternal(aSpreadSheet, lParentLink, Nothing)
            End If
        End Sub
        ''' <summary>
        ''' Copies seven of the link's keys onto a cell. CELL is not one of them, and the cell's
        ''' SS_ID is not set here.
        ''' </summary>
        Friend Overrides Sub SetParentLinkKeys(lRowCell As RndvScMeCellSpreadSheetCell, aParentLink As RndvScMeCellSpreadSheet)
            lRowCell.SC = aParentLink.SC
            lRowCell.PG = aParentLink.PG
            lRowCell.PGNODE = aParentLink.PGNODE
            lRowCell.PA = aParentLink.PA
            lRowCell.PANODE = aParentLink.PANODE
            lRowCell.ME = aParentLink.ME
            lRowCell.MENODE = aParentLink.MENODE
        End Sub

        ''' <summary>
        ''' Edits go to the spreadsheet held on the header DTO. aField must not be Nothing, because
        ''' its SpreadSheet is read directly.
        ''' </summary>
        Public Sub SetCell(aField As MethodCellHeaderDTO, aCellId As String, aCell As SheetCellDTO) Implements ISampleSpreadSheetMethodCell.SetCell
            SetCellInternal(aField.SpreadSheet, aCellId, aCell)
        End Sub

        Public Sub SetCells(aField As MethodCellHeaderDTO, aCellRangeId As String, aCells As List(Of List(Of SheetCellDTO))) Implements ISampleSpreadSheetMethodCell.SetCells
            SetCellsInternal(aField.SpreadSheet, aCellRangeId, aCells)
        End Sub


        ''' <summary>
        ''' The base mapping fills the common columns, then VALUE_F and VALUE_R are copied from the
        ''' DTO. GetSpreadSheetCellDTO does the reverse, so a new column has to be added in both
        ''' places.
        ''' </summary>
        Protected Overrides Function MapSheetCell(aCell As SheetCellDTO, Optional aCellEntity As RndvScMeCellSpreadSheetCell = Nothing) As RndvScMeCellSpreadSheetCell
            Dim lCellEntity = MyBase.MapSheetCell(aCell, aCellEntity)
            lCellEntity.VALUE_F = aCell.ValueF
            lCellEntity.VALUE_R = aCell.ValueR
            Return lCellEntity
        End Function

        ''' <summary>
        ''' Resolves a cell to the display title of the method cell that owns its sheet, in two
        ''' hops. First the cell finds its sheet by SC, PG, PGNODE, PA, ME and MENODE, plus SS_ID
        ''' matched against the sheet ID. Then the sheet finds its parent cell by the full key.
        ''' </summary>
        Protected Overrides Function GetCellName(aCell As RndvScMeCellSpreadSheetCell) As String
            Dim lParentSheet = Session.Context.RndvScMeCellSpreadSheet.FirstOrDefault(Function(x) x.SC = aCell.SC AndAlso
                                                                                                     x.PG = aCell.PG AndAlso
                                                                                                     x.PGNODE = aCell.PGNODE AndAlso
                                                                                                     x.PA = aCell.PA AndAlso
                                                                                                     x.ME = aCell.ME AndAlso
                                                                                                     x.MENODE = aCell.MENODE AndAlso
                                                                                                     x.ID = aCell.SS_ID)

            ' The database is searched first. The parent cell is matched on SC, PG, PGNODE, PA,
            ' PANODE, ME, MENODE and CELL. If the sheet is found here but its parent
            ' is not, Local is not searched and the name is empty.
            Dim lParent = If(lParentSheet Is Nothing, Nothing, Session.Context.RndvScMeCell.FirstOrDefault(Function(x) x.SC = lParentSheet.SC AndAlso
                                                                                                                        x.PG = lParentSheet.PG AndAlso
                                                                                                                        x.PGNODE = lParentSheet.PGNODE AndAlso
                                                                                                                        x.PA = lParentSheet.PA AndAlso
                                                                                                                        x.PANODE = lParentSheet.PANODE AndAlso
                                                                                                                        x.ME = lParentSheet.ME AndAlso
                                                                                                                        x.MENODE = lParentSheet.MENODE AndAlso
                                                                                                                        x.CELL = lParentSheet.CELL))
            ' Local entities are searched only when the database holds no matching sheet. This
            ' covers a sheet and parent added to this context but not yet saved.
            If lParentSheet Is Nothing Then
                lParentSheet = Session.Context.RndvScMeCellSpreadSheet.Local.FirstOrDefault(Function(x) x.SC = aCell.SC AndAlso
                                                                                                      x.PG = aCell.PG AndAlso
                                                                                                      x.PGNODE = aCell.PGNODE AndAlso
                                                                                                      x.PA = aCell.PA AndAlso
                                                                                                      x.ME = aCell.ME AndAlso
                                                                                                      x.MENODE = aCell.MENODE AndAlso
                                                                                                      x.ID = aCell.SS_ID)
                If lParentSheet IsNot Nothing Then
                    lParent = Session.Context.RndvScMeCell.Local.FirstOrDefault(Function(x) x.SC = lParentSheet.SC AndAlso
                                                                                           x.PG = lParentSheet.PG AndAlso
                                                                                           x.PGNODE = lParentSheet.PGNODE AndAlso
                                                                                           x.PA = lParentSheet.PA AndAlso
                                                                                           x.PANODE = lParentSheet.PANODE AndAlso
                                                                                           x.ME = lParentSheet.ME AndAlso
                                                                                           x.MENODE = lParentSheet.MENODE AndAlso
                                                                                           x.CELL = lParentSheet.CELL)
                End If
            End If
            ' Returns an empty string, not Nothing, when no parent was found in either place.
            If lParent Is Nothing Then
                Return String.Empty
            End If
            Return lParent.DSP_TITLE
        End Function

        ''' <summary>
        ''' Keeps at most one link per full key: any existing link with the same eight keys is
        ''' removed before the new one is added. Only the database is searched, not Local.
        ''' SingleOrDefault throws if more than one such link already exists.
        ''' </summary>
        Friend Overrides Sub AddSpreadSheetLinkUnique(aParentLink As RndvScMeCellSpreadSheet)
            Dim lSpreadsheetLink = Session.Context.RndvScMeCellSpreadSheet.SingleOrDefault(Function(x) x.SC = aParentLink.SC AndAlso
                                                                                                        x.PG = aParentLink.PG AndAlso
                                                                                                        x.PGNODE = aParentLink.PGNODE AndAlso
                                                                                                        x.PA = aParentLink.PA AndAlso
                                                                                                        x.PANODE = aParentLink.PANODE AndAlso
                                                                                                        x.ME = aParentLink.ME AndAlso
                                                                                                        x.MENODE = aParentLink.MENODE AndAlso
                                                                                                        x.CELL = aParentLink.CELL)
            Remove(lSpreadsheetLink)
            Session.Context.RndvScMeCellSpreadSheet.AddFast(Session.Context, aParentLink)
        End Sub

#End Region

#Region " Sample layout [RndvScMeCell] "

        ''' <summary>
        ''' With aLogHistory, the cell is replaced by what AddHistory returns, and that object is
        ''' the one added. When a row is given, the cell joins that row's collection; with no row,
        ''' it is added straight to the context.
        ''' </summary>
        Friend Overrides Sub AddWorkSheetCell(aRowCell As RndvScMeCellSpreadSheetCell, aWsRow As RndvSpreadSheetOpRow, Optional aLogHistory As Boolean = True)
            aRowCell = If(aLogHistory, MyBase.AddHistory(aRowCell), aRowCell)
            If aWsRow IsNot Nothing Then
                aWsRow.RndvScMeCellSpreadSheetCell.Add(aRowCell)
            Else
                Session.Context.RndvScMeCellSpreadSheetCell.AddFast(Session.Context, aRowCell)
            End If
        End Sub

#End Region

#End Region

#Region " DB "

#Region " Spreadsheet Row "

        ''' <summary>
        ''' ToList returns a new list, so callers can change the row's collection while walking the
        ''' result.
        ''' </summary>
        Friend Overrides Function GetSpreadSheetCells(aParent As RndvSpreadSheetOpRow) As List(Of RndvScMeCellSpreadSheetCell)
            Return aParent.RndvScMeCellSpreadSheetCell.ToList
        End Function

#End Region

#Region " RndvScMeCellSpreadSheet "

#End Region

#Region " RndvScMeCellSpreadSheetCell "

#End Region

#End Region

        ''' <summary>
        ''' Adds measurement-range settings, read from the sheet's columns, to the base DTO. For
        ''' example, a HEADER of "1" gives HasHeaders True, while "0", "true" or Nothing give False.
        ''' The dependent-formula flag comes only from the base call.
        ''' </summary>
        Protected Overrides Function GetSpreadSheetDTO(aSpreadSheet As RndvSpreadSheetOp, ByRef aHasDependentFormulas As Boolean) As SpreadSheetDTO
            Dim lSpreadSheet = MyBase.GetSpreadSheetDTO(aSpreadSheet, aHasDependentFormulas)
            lSpreadSheet.Custom.MeasurementRanges = New MeasurementRangesConfig With {
                    .Component = aSpreadSheet.COMP_ID,
                    .ComponentColumn = aSpreadSheet.COMP_COL,
                    .ComponentType = aSpreadSheet.COMP_TP,
                    .Dilution = aSpreadSheet.DILUTION,
                    .DilutionType = aSpreadSheet.DILUTION_TP,
                    .HasHeaders = aSpreadSheet.HEADER IsNot Nothing AndAlso aSpreadSheet.HEADER.Equals("1"),
                    .Target = aSpreadSheet.TARGET_COL
                    }
            Return lSpreadSheet
        End Function
        ''' <summary>
        ''' Mirrors MapSheetCell by copying VALUE_F and VALUE_R back onto the DTO after the base has
        ''' filled the common fields.
        ''' </summary>
        Protected Overrides Function GetSpreadSheetCellDTO(aSsCell As RndvScMeCellSpreadSheetCell, aValidations As IReadOnlyList(Of RndvSpreadSheetOpCellValidation), ByRef aHasDependentFormulas As Boolean) As SheetCellDTO
            Dim lCell = MyBase.GetSpreadSheetCellDTO(aSsCell, aValidations, aHasDependentFormulas)
            lCell.ValueF = aSsCell.VALUE_F
            lCell.ValueR = aSsCell.VALUE_R
            Return lCell
        End Function

        ''' <summary>
        ''' Deletes the whole row instead of going cell by cell when three things hold: deletion is
        ''' requested, the row has no HEIGHT set, and the cells being deleted are at least as many
        ''' as the row's cells tracked in Local. For example, a row with three tracked cells and
        ''' three entries in aWsCells is removed entirely; with two entries, only those two cells
        ''' and their validations go. Cells not loaded into Local are not counted.
        ''' </summary>
        Friend Overrides Sub RemoveWorkSheetRowOrCells(aWsRow As RndvSpreadSheetOpRow, aWsCells As List(Of SheetCellValidationPair(Of RndvScMeCellSpreadSheetCell, RndvSpreadSheetOpCellValidation)), aShouldDeleteRow As Boolean)
            With aWsRow
                If aShouldDeleteRow AndAlso .HEIGHT.HasValue = False AndAlso Session.Context.RndvScMeCellSpreadSheetCell.Local.AsEnumerable().Count(Function(x) x.SS_ID = aWsRow.SS_ID AndAlso
                                                                                                                                                 x.WS_ID = aWsRow.WS_ID AndAlso
                                                                                                                                                 x.ROW_ID = aWsRow.ID) <= aWsCells.Count Then
                    ' Delete Row, since all cells will be deleted
                    RemoveWorkSheetRow(aWsRow)
                    Return
                End If
                ' Each cell's validation, when present, is removed before the cell itself.
                For Each lCell In aWsCells
                    ' Delete validation for each cell if it exist
                    If lCell.Validation IsNot Nothing Then RemoveCellValidation(lCell.Validation)
                    Session.Context.RndvScMeCellSpreadSheetCell.RemoveFast(Session.Context, lCell.Cell)
                Next
            End With
        End Sub

    End Class
End Namespace

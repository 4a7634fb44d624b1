' Stores and edits spreadsheets attached to info fields of a specification by plugging
' entity-specific queries into the generic operational spreadsheet base class. The base class
' drives adding, updating, setting cells and removing, and calls back into this class to find link
' rows, copy the parent's composite key (SP, SP_VERSION, IC, ICNODE, II, IINODE) onto cells, and
' place new cells. Lookups generally query the database through the session's context and, where
' needed, fall back to the context's Local cache so that entities added but not yet saved are
' still found.
Imports System.Linq.Expressions
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
    Public Class SpecificationSpreadSheetInfoField
        Inherits RnD.BusinessLayer.EF.SpreadSheet.OperationalSpreadSheetBase(Of Model.EF.RndvSpIi, Model.EF.RndvSpIiSpreadSheet, Model.EF.RndvSpIiSpreadSheetCell)
        Implements BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationSpreadSheetInfoField

        Private mInfoFieldSpreadSheet As BusinessLayer.EF.SpreadSheet.InfoFieldSpreadSheet

        ''' <summary>
        ''' Maps a worksheet to the info-field cell collection of each of its rows; GetSelector
        ''' hands it to the base class, and it is shared because it holds no per-instance state.
        ''' </summary>
        Private Shared ReadOnly mSelector As System.Linq.Expressions.Expression(Of Func(Of RnD.Model.EF.RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of Model.EF.RndvSpIiSpreadSheetCell)))) = Function(x) From y In x.RndvSpreadSheetRow Select y.RndvSpIiSpreadSheetCell

        Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private ReadOnly Property InfoFieldSpreadSheet As BusinessLayer.EF.SpreadSheet.InfoFieldSpreadSheet
            Get
                ' Built on first access from the current session, so it works against the same
                ' context as this class.
                If mInfoFieldSpreadSheet Is Nothing Then
                    mInfoFieldSpreadSheet = New BusinessLayer.EF.SpreadSheet.InfoFieldSpreadSheet(Session)
                End If
                Return mInfoFieldSpreadSheet
            End Get
        End Property

        Protected Overrides Function GetSelector() As Expression(Of Func(Of Model.EF.RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of Model.EF.RndvSpIiSpreadSheetCell))))
            Return mSelector
        End Function

        Protected Overrides Function GetCellName(ByVal aCell As Model.EF.RndvSpIiSpreadSheetCell) As String
            ' The link row is matched on the cell's key parts plus SS_ID and without ICNODE; the
            ' info field is then matched on all six keys of that link, and its DSP_TITLE becomes
            ' the cell name.
            Dim lParent As Model.EF.RndvSpIiSpreadSheet = Session.Context.RndvSpIiSpreadSheet.FirstOrDefault(Function(x) x.SP = aCell.SP AndAlso
                                                                                                                     x.SP_VERSION = aCell.SP_VERSION AndAlso
                                                                                                                     x.IC = aCell.IC AndAlso
                                                                                                                     x.IINODE = aCell.IINODE AndAlso
                                                                                                                     x.ID = aCell.SS_ID)
            Dim lIi As Model.EF.RndvSpIi = Nothing
            If lParent IsNot Nothing Then
                lIi = Session.Context.RndvSpIi.FirstOrDefault(Function(x) x.SP = lParent.SP AndAlso
                                                                  x.SP_VERSION = lParent.SP_VERSION AndAlso
                                                                  x.IC = lParent.IC AndAlso
                                                                  x.ICNODE = lParent.ICNODE AndAlso
                                                                  x.II = lParent.II AndAlso
                                                                  x.IINODE = lParent.IINODE)
            End If
            ' The Local cache is only searched when the database has no matching link; if the link
            ' is found in the database but the info field is not, no local search is made and the
            ' result is an empty string.
            If lParent Is Nothing Then
                lParent = Session.Context.RndvSpIiSpreadSheet.Local.FirstOrDefault(Function(x) x.SP = aCell.SP AndAlso
                                                                                       x.SP_VERSION = aCell.SP_VERSION AndAlso
                                                                                       x.IC = aCell.IC AndAlso
                                                                                       x.IINODE = aCell.IINODE AndAlso
                                                                                       x.ID = aCell.SS_ID)
                If lParent IsNot Nothing Then
                    lIi = Session.Context.RndvSpIi.Local.FirstOrDefault(Function(x) x.SP = lParent.SP AndAlso
                                                                            x.SP_VERSION = lParent.SP_VERSION AndAlso
                                                                            x.IC = lParent.IC AndAlso
                                                                            x.ICNODE = lParent.ICNODE AndAlso
                                                                            x.II = lParent.II AndAlso
                                                                            x.IINODE = lParent.IINODE)
                End If
            End If
            ' An empty string is returned when no info field can be resolved from either source.
            Return If(lIi IsNot Nothing, lIi.DSP_TITLE, String.Empty)
        End Function

        Friend Overloads Sub Create(ByVal aSpreadSheet As BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO,
                                    ByVal aParent As Model.EF.RndvSpIi)
            ' A missing spreadsheet is ignored silently rather than creating an empty link.
            If aSpreadSheet Is Nothing Then Exit Sub
            ' Clearing the ID means the DTO reaches AddOrUpdateInternal without a sheet
            ' identifier, and the link is also built without one; unlike AddOrUpdate, no worksheet
            ' list is passed.
            aSpreadSheet.ID = Nothing
            Dim lParentLink As New Model.EF.RndvSpIiSpreadSheet With {
                    .SP = aParent.SP,
                    .SP_VERSION = aParent.SP_VERSION,
                    .IC = aParent.IC,
                    .ICNODE = aParent.ICNODE,
                    .II = aParent.II,
                    .IINODE = aParent.IINODE
                }
            MyBase.AddOrUpdateInternal(aSpreadSheet, lParentLink, Nothing)
        End Sub

        Friend Overloads Sub AddOrUpdate(ByVal aSpreadSheet As BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO,
                                ByVal aParent As BusinessLayer.Interfaces.Model.InfoFieldDTO,
                                Optional ByVal aWs As List(Of Model.EF.RndvSpreadSheetOpWs) = Nothing)
            If aSpreadSheet Is Nothing Then Exit Sub
            ' The link takes the DTO's ID, or the default value when the DTO has none, and its
            ' keys come from the info field; each key is read through Value, so the parent must
            ' carry all six.
            Dim lParentLink As New Model.EF.RndvSpIiSpreadSheet With {
                                                                .ID = aSpreadSheet.ID.GetValueOrDefault,
                                                                .SP = aParent.ParentId.Value,
                                                                .SP_VERSION = aParent.ParentVersion.Value,
                                                                .IC = aParent.InfoCard.Value,
                                                                .ICNODE = aParent.InfoCardNodeNumber.Value,
                                                                .II = aParent.ID.Value,
                                                                .IINODE = aParent.InfoFieldNodeNumber.Value
                                                            }
            MyBase.AddOrUpdateInternal(aSpreadSheet, lParentLink, aWs)
        End Sub

        ''' <summary>
        ''' Only these five keys are copied onto the cell; II and SS_ID are not set here.
        ''' </summary>
        Friend Overrides Sub SetParentLinkKeys(ByVal lRowCell As Model.EF.RndvSpIiSpreadSheetCell,
                                               ByVal aParentLink As Model.EF.RndvSpIiSpreadSheet)
            lRowCell.SP = aParentLink.SP
            lRowCell.SP_VERSION = aParentLink.SP_VERSION
            lRowCell.IC = aParentLink.IC
            lRowCell.ICNODE = aParentLink.ICNODE
            lRowCell.IINODE = aParentLink.IINODE
        End Sub

        Public Sub SetCell(ByVal aInfoField As BusinessLayer.Interfaces.Model.InfoFieldDTO, ByVal aCellId As String, ByVal aCell As BusinessLayer.Interfaces.Model.SpreadSheet.SheetCellDTO) Implements BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationSpreadSheetInfoField.SetCell
            ' The target spreadsheet is taken from the info field, so the caller supplies only the
            ' cell identifier and value.
            MyBase.SetCellInternal(aInfoField.SpreadSheet, aCellId, aCell)
        End Sub

        Public Sub SetCells(ByVal aInfoField As BusinessLayer.Interfaces.Model.InfoFieldDTO, ByVal aCellRangeId As String, ByVal aCells As List(Of List(Of BusinessLayer.Interfaces.Model.SpreadSheet.SheetCellDTO))) Implements BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationSpreadSheetInfoField.SetCells
            ' Same as SetCell, but for a rectangular block given as rows of cells under one range
            ' identifier.
            MyBase.SetCellsInternal(aInfoField.SpreadSheet, aCellRangeId, aCells)
        End Sub

        Friend Overrides Sub AddSpreadSheetLinkUnique(ByVal aParentLink As Model.EF.RndvSpIiSpreadSheet)
            ' Any existing link with the same six keys is found first; SingleOrDefault throws if
            ' more than one matches.
            Dim lLink As Model.EF.RndvSpIiSpreadSheet = Session.Context.RndvSpIiSpreadSheet.SingleOrDefault(Function(x) x.SP = aParentLink.SP AndAlso
                     x.SP_VERSION = aParentLink.SP_VERSION AndAlso
                     x.IC = aParentLink.IC AndAlso
                     x.ICNODE = aParentLink.ICNODE AndAlso
                     x.II = aParentLink.II AndAlso
                     x.IINODE = aParentLink.IINODE)
            ' The old link is removed before the new one is added, so the new link replaces it and
            ' the key stays unique.
            MyBase.Remove(lLink)
            Session.Context.RndvSpIiSpreadSheet.AddFast(Session.Context, aParentLink)
        End Sub

        Friend Overrides Sub AddWorkSheetCell(ByVal aRowCell As Model.EF.RndvSpIiSpreadSheetCell, ByVal aWsRow As Model.EF.RndvSpreadSheetOpRow, Optional ByVal aLogHistory As Boolean = True)
            ' When history logging is on, which is the default, the cell returned by AddHistory is
            ' the one stored instead of the original.
            aRowCell = If(aLogHistory, AddHistory(aRowCell), aRowCell)
            ' With a row, the cell is attached through the row's navigation collection; without
            ' one, it is added directly to the context's cell set.
            If aWsRow IsNot Nothing Then
                aWsRow.RndvSpIiSpreadSheetCell.Add(aRowCell)
            Else
                Session.Context.RndvSpIiSpreadSheetCell.AddFast(Session.Context, aRowCell)
            End If
        End Sub

        Friend Overrides Function GetSpreadSheetCells(ByVal aParent As Model.EF.RndvSpreadSheetOpRow) As List(Of Model.EF.RndvSpIiSpreadSheetCell)
            Return aParent.RndvSpIiSpreadSheetCell.ToList
        End Function

        Protected Overrides Function GetCells(ByVal aId As Decimal, ByVal aLocal As Boolean) As List(Of Model.EF.RndvSpIiSpreadSheetCell)
            ' aLocal selects between the context's Local cache, which includes unsaved cells, and
            ' a database query; both filter on SS_ID.
            Return (If(Not aLocal, From x In Session.Context.RndvSpIiSpreadSheetCell
                                       Where x.SS_ID.Equals(aId), From x In Session.Context.RndvSpIiSpreadSheetCell.Local
                                                                  Where x.SS_ID.Equals(aId))).ToList
        End Function

        Friend Overrides Sub RemoveWorkSheetRowOrCells(ByVal aWsRow As Model.EF.RndvSpreadSheetOpRow,
                                                       ByVal aWsCells As List(Of BusinessLayer.Interfaces.Model.SpreadSheet.SheetCellValidationPair(Of Model.EF.RndvSpIiSpreadSheetCell, Model.EF.RndvSpreadSheetOpCellValidation)),
                                                       ByVal aShouldDeleteRow As Boolean)
            ' The whole row is deleted only when asked, when the row has no explicit HEIGHT, and
            ' when the locally tracked cells of that row number no more than the cells being
            ' removed. For example, with 3 local cells in the row, removing 3 deletes the row,
            ' while removing 2 deletes just those cells.
            If aShouldDeleteRow AndAlso (aWsRow.HEIGHT Is Nothing) AndAlso Session.Context.RndvSpIiSpreadSheetCell.Local.AsEnumerable().Count(Function(x) x.SS_ID = aWsRow.SS_ID AndAlso
                            x.WS_ID = aWsRow.WS_ID AndAlso
                            x.ROW_ID = aWsRow.ID) <= aWsCells.Count Then
                RemoveWorkSheetRow(aWsRow)
                Exit Sub
            End If

            ' Each cell's validation, if present, is removed before the cell itself.
            For Each lCellPair In aWsCells
                If lCellPair.Validation IsNot Nothing Then
                    RemoveCellValidation(lCellPair.Validation)
                End If
                Session.Context.RndvSpIiSpreadSheetCell.RemoveFast(Session.Context, lCellPair.Cell)
            Next
        End Sub

        ''' <summary>
        ''' Private, so this removal is reachable only through the interface; it forwards to the
        ''' base class.
        ''' </summary>
        Private Sub Remove(ByVal aParentLink As Model.EF.RndvSpIiSpreadSheet) Implements BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationSpreadSheetInfoField.Remove
            MyBase.Remove(aParentLink)
        End Sub

    End Class
End Namespace

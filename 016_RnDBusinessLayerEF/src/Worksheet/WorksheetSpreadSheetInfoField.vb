' Connects the generic operational spreadsheet logic to spreadsheets that belong to a worksheet
' info field. It supplies the entity-specific key copying, cell naming and row and cell removal. A
' spreadsheet header is keyed by WS, IC, ICNODE, II and IINODE, and those keys are copied onto
' every cell so each cell leads back to its info field. Create and AddOrUpdate build a header from
' a parent and pass it to AddOrUpdateInternal, while SetCell and SetCells pass the info field's
' spreadsheet to the base class.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Worksheet
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Worksheet
    Public Class WorksheetSpreadSheetInfoField : Inherits OperationalSpreadSheetBase(Of RndvWsIi, RndvWsIiSpreadSheet, RndvWsIiSpreadSheetCell) : Implements IWorksheetSpreadSheetInfoField
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Created on first access with the same Session and then reused for the life of this
        ''' instance.
        ''' </summary>
        Private ReadOnly Property InfoFieldSpreadSheet As InfoFieldSpreadSheet
            Get
                If _mInfoFieldSpreadSheet Is Nothing Then
                    _mInfoFieldSpreadSheet = New InfoFieldSpreadSheet(Session)
                End If
                Return _mInfoFieldSpreadSheet
            End Get
        End Property
        Private _mInfoFieldSpreadSheet As InfoFieldSpreadSheet

        ''' <summary>
        ''' Built once and shared by all instances; it projects a worksheet's rows to their
        ''' info-field cell collections, and GetSelector hands it to the base class.
        ''' </summary>
        Private Shared ReadOnly mSelector As Expression(Of Func(Of RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of RndvWsIiSpreadSheetCell)))) =
            Function(x) CType(x.RndvSpreadSheetRow, IEnumerable(Of RndvSpreadSheetOpRow)).Select(Function(y) y.RndvWsIiSpreadSheetCell)

        Protected Overrides Function GetSelector() As Expression(Of Func(Of RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of RndvWsIiSpreadSheetCell))))
            Return mSelector
        End Function

        ''' <summary>
        ''' Returns the DSP_TITLE of the info field that owns the cell, or an empty string when
        ''' either the header or the info field cannot be found. The header match uses SS_ID as the
        ''' header ID and does not compare ICNODE; the info field match does compare ICNODE.
        ''' </summary>
        Protected Overrides Function GetCellName(ByVal aCell As RndvWsIiSpreadSheetCell) As String
            Dim lSpreadSheet = Session.Context.RndvWsIiSpreadSheet.FirstOrDefault(Function(x) x.WS = aCell.WS AndAlso
            x.IC = aCell.IC AndAlso x.II = aCell.II AndAlso x.IINODE = aCell.IINODE AndAlso x.ID = aCell.SS_ID)

            Dim lIi As RndvWsIi = Nothing

            If lSpreadSheet IsNot Nothing Then
                lIi = Session.Context.RndvWsIi.FirstOrDefault(Function(x) x.WS = lSpreadSheet.WS AndAlso
                x.IC = lSpreadSheet.IC AndAlso x.ICNODE = lSpreadSheet.ICNODE AndAlso x.II = lSpreadSheet.II AndAlso x.IINODE = lSpreadSheet.IINODE)
            End If

            ' The database query cannot see entities that were added but not yet saved, so the
            ' context's Local cache is searched. This happens only when the database found no
            ' header; a header found in the database with no matching info field is not retried
            ' locally.
            If lSpreadSheet Is Nothing Then
                lSpreadSheet = Session.Context.RndvWsIiSpreadSheet.Local.FirstOrDefault(Function(x) x.WS = aCell.WS AndAlso
                x.IC = aCell.IC AndAlso x.II = aCell.II AndAlso x.IINODE = aCell.IINODE AndAlso x.ID = aCell.SS_ID)

                If lSpreadSheet IsNot Nothing Then
                    lIi = Session.Context.RndvWsIi.Local.FirstOrDefault(Function(x) x.WS = lSpreadSheet.WS AndAlso
                    x.IC = lSpreadSheet.IC AndAlso x.ICNODE = lSpreadSheet.ICNODE AndAlso x.II = lSpreadSheet.II AndAlso x.IINODE = lSpreadSheet.IINODE)
                End If
            End If

            If lIi IsNot Nothing Then
                Return lIi.DSP_TITLE
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Clears the caller's DTO ID so that AddOrUpdateInternal receives it as a new sheet, and
        ''' copies the five keys from the parent entity.
        ''' </summary>
        Friend Overloads Sub Create(ByVal aSpreadSheet As SpreadSheetDTO, ByVal aParent As RndvWsIi)
            If aSpreadSheet Is Nothing Then Exit Sub

            aSpreadSheet.ID = Nothing
            Dim lSpreadSheet As New RndvWsIiSpreadSheet() With {.WS = aParent.WS, .IC = aParent.IC,
                .ICNODE = aParent.ICNODE, .II = aParent.II, .IINODE = aParent.IINODE}

            AddOrUpdateInternal(aSpreadSheet, lSpreadSheet, Nothing)
        End Sub

        Friend Overloads Sub AddOrUpdate(ByVal aSpreadSheet As SpreadSheetDTO, ByVal aParent As InfoFieldDTO)
            If aSpreadSheet Is Nothing Then Exit Sub

            ' A missing DTO ID becomes 0 through GetValueOrDefault. Each parent key is read with
            ' .Value, so any unset key throws InvalidOperationException.
            Dim lSpreadSheet As New RndvWsIiSpreadSheet() With {.ID = aSpreadSheet.ID.GetValueOrDefault(), .WS = aParent.ParentId.Value, .IC = aParent.InfoCard.Value,
                .ICNODE = aParent.InfoCardNodeNumber.Value, .II = aParent.ID.Value, .IINODE = aParent.InfoFieldNodeNumber.Value}

            AddOrUpdateInternal(aSpreadSheet, lSpreadSheet, Nothing)
        End Sub

        ''' <summary>
        ''' Copies only the five owner keys; the cell's SS_ID is left as it was.
        ''' </summary>
        Friend Overrides Sub SetParentLinkKeys(ByVal lRowCell As RndvWsIiSpreadSheetCell, ByVal aParentLink As RndvWsIiSpreadSheet)
            lRowCell.WS = aParentLink.WS
            lRowCell.IC = aParentLink.IC
            lRowCell.ICNODE = aParentLink.ICNODE
            lRowCell.II = aParentLink.II
            lRowCell.IINODE = aParentLink.IINODE
        End Sub

        Public Overloads Sub SetCell(ByVal aInfoField As InfoFieldDTO, ByVal aCellId As String, ByVal aCell As SheetCellDTO) _
            Implements IWorksheetSpreadSheetInfoField.SetCell
            SetCellInternal(aInfoField.SpreadSheet, aCellId, aCell)
        End Sub

        Public Overloads Sub SetCells(ByVal aInfoField As InfoFieldDTO, ByVal aCellRangeId As String,
                                      ByVal aCells As List(Of List(Of SheetCellDTO))) _
            Implements IWorksheetSpreadSheetInfoField.SetCells
            SetCellsInternal(aInfoField.SpreadSheet, aCellRangeId, aCells)
        End Sub

        Friend Overrides Sub AddSpreadSheetLinkUnique(ByVal aParentLink As RndvWsIiSpreadSheet)
            ' SingleOrDefault throws if two headers share the same five keys. Removing the
            ' existing header before adding the new one keeps at most one spreadsheet per info
            ' field.
            Dim lExistingLink = Session.Context.RndvWsIiSpreadSheet.SingleOrDefault(Function(x) x.WS = aParentLink.WS AndAlso
                x.IC = aParentLink.IC AndAlso x.ICNODE = aParentLink.ICNODE AndAlso x.II = aParentLink.II AndAlso x.IINODE = aParentLink.IINODE)

            Remove(lExistingLink)
            Session.Context.RndvWsIiSpreadSheet.AddFast(Session.Context, aParentLink)
        End Sub

        Friend Overrides Sub AddWorkSheetCell(ByVal aRowCell As RndvWsIiSpreadSheetCell, ByVal aWsRow As RndvSpreadSheetOpRow, _
            Optional ByVal aLogHistory As Boolean = True)
            ' When history is logged, the object returned by AddHistory is the one that gets
            ' added, not the original cell.
            aRowCell = If(aLogHistory, AddHistory(aRowCell), aRowCell)

            ' Adding through the row's collection ties the cell to that row; with no row, the cell
            ' goes straight into the context set.
            If aWsRow IsNot Nothing Then
                aWsRow.RndvWsIiSpreadSheetCell.Add(aRowCell)
            Else
                Session.Context.RndvWsIiSpreadSheetCell.AddFast(Session.Context, aRowCell)
            End If
        End Sub

        Friend Overrides Function GetSpreadSheetCells(ByVal aParent As RndvSpreadSheetOpRow) As List(Of RndvWsIiSpreadSheetCell)
            Return aParent.RndvWsIiSpreadSheetCell.ToList
        End Function

        Friend Overrides Sub RemoveWorkSheetRowOrCells(ByVal aWsRow As RndvSpreadSheetOpRow,
            ByVal aWsCells As List(Of SheetCellValidationPair(Of RndvWsIiSpreadSheetCell, RndvSpreadSheetOpCellValidation)), ByVal aShouldDeleteRow As Boolean)
            ' The whole row is removed only when deletion is requested, HEIGHT is unset, and the
            ' row's locally tracked cells number no more than the cells passed in. For example, 3
            ' tracked cells and 3 passed removes the row; 4 tracked and 3 passed removes only
            ' those 3 cells. Cells that were never loaded are not counted.
            If aShouldDeleteRow AndAlso aWsRow.HEIGHT Is Nothing AndAlso Session.Context.RndvWsIiSpreadSheetCell.Local.AsEnumerable().Count(Function(x) x.SS_ID = aWsRow.SS_ID AndAlso
                x.WS_ID = aWsRow.WS_ID AndAlso x.ROW_ID = aWsRow.ID) <= aWsCells.Count Then
                RemoveWorkSheetRow(aWsRow)
            Else
                For Each lCell In aWsCells
                    ' Each cell's validation, if it has one, is removed before the cell itself.
                    If lCell.Validation IsNot Nothing Then RemoveCellValidation(lCell.Validation)
                    Session.Context.RndvWsIiSpreadSheetCell.RemoveFast(Session.Context, lCell.Cell)
                Next
            End If
        End Sub
    End Class
End Namespace

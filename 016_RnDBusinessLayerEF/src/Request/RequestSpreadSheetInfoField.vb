' Adapts the shared operational spreadsheet base to spreadsheets attached to request info fields
' by supplying the entity-specific parts: how to reach cells from a worksheet, how to stamp a cell
' with its parent's key, and how to add, list or delete cells and links. Create and AddOrUpdate
' build a link entity keyed by the parent's RQ, IC, ICNODE, II and IINODE and hand it, with the
' DTO, to the base's AddOrUpdateInternal. SetCell and SetCells forward the info field's own
' spreadsheet DTO to the base. All queries and changes go through the context of the session given
' at construction.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Customization
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request
    Public Class RequestSpreadSheetInfoField
        Inherits OperationalSpreadSheetBase(Of RndvRqIi, Global.RnD.Model.EF.RndvRqIiSpreadSheet, Global.RnD.Model.EF.RndvRqIiSpreadSheetCell)
        Implements IRequestSpreadSheetInfoField

        Private mInfoFieldSpreadSheet As InfoFieldSpreadSheet

        Public Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub
        ''' <summary>
        ''' Creates the helper on first access with this instance's session, then returns the same
        ''' object on every later access.
        ''' </summary>
        Private ReadOnly Property InfoFieldSpreadSheet() As InfoFieldSpreadSheet
            Get
                If mInfoFieldSpreadSheet Is Nothing Then
                    mInfoFieldSpreadSheet = New InfoFieldSpreadSheet(Session)
                End If
                Return mInfoFieldSpreadSheet
            End Get
        End Property

        ''' <summary>
        ''' Built once in the shared constructor and shared by all instances; it is an expression
        ''' tree rather than a compiled delegate.
        ''' </summary>
        Private Shared ReadOnly mSelector As Expression(Of Func(Of Global.RnD.Model.EF.RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of Global.RnD.Model.EF.RndvRqIiSpreadSheetCell))))
        Shared Sub New()

            ' Maps each worksheet row to its cell collection, so the result holds one collection
            ' per row.
            mSelector = Function(x) x.RndvSpreadSheetRow.Select(Of ICollection(Of Global.RnD.Model.EF.RndvRqIiSpreadSheetCell))(Function(y) y.RndvRqIiSpreadSheetCell)
        End Sub
        Protected Overrides Function GetSelector() As Expression(Of Func(Of Global.RnD.Model.EF.RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of Global.RnD.Model.EF.RndvRqIiSpreadSheetCell))))
            Return mSelector
        End Function
        ''' <summary>
        ''' Resolves a cell to its info field's display title in two steps: cell to spreadsheet
        ''' link, then link to info field.
        ''' </summary>
        Protected Overrides Function GetCellName(ByVal aCell As Global.RnD.Model.EF.RndvRqIiSpreadSheetCell) As String
            ' The link is matched on the cell's RQ, IC, II, IINODE and SS_ID against the link ID;
            ' ICNODE is not part of this match, but the info field lookup below uses the link's
            ' ICNODE.
            Dim lSpreadSheetInfoField = Session.Context.RndvRqIiSpreadSheet.FirstOrDefault(Function(x) x.RQ = aCell.RQ AndAlso x.IC = aCell.IC AndAlso
                                                                                                x.II = aCell.II AndAlso x.IINODE = aCell.IINODE AndAlso
                                                                                                x.ID = aCell.SS_ID)
            Dim lInfoField As Global.RnD.Model.EF.RndvRqIi = Nothing

            If lSpreadSheetInfoField IsNot Nothing Then
                lInfoField = Session.Context.RndvRqIi.FirstOrDefault(Function(x) x.RQ = lSpreadSheetInfoField.RQ AndAlso
                                                                         x.IC = lSpreadSheetInfoField.IC AndAlso
                                                                         x.ICNODE = lSpreadSheetInfoField.ICNODE AndAlso
                                                                         x.II = lSpreadSheetInfoField.II AndAlso
                                                                         x.IINODE = lSpreadSheetInfoField.IINODE)
            End If
            ' When the link is not in the database, the search is repeated over Local, the
            ' entities the context already tracks, including added but unsaved ones. If the link
            ' is found in the database but its info field is not, Local is not searched for the
            ' info field.
            If lSpreadSheetInfoField Is Nothing Then
                lSpreadSheetInfoField = Session.Context.RndvRqIiSpreadSheet.Local.FirstOrDefault(Function(x) x.RQ = aCell.RQ AndAlso x.IC = aCell.IC AndAlso
                                                                     x.II = aCell.II AndAlso x.IINODE = aCell.IINODE AndAlso
                                                                     x.ID = aCell.SS_ID)
                If lSpreadSheetInfoField IsNot Nothing Then
                    lInfoField = Session.Context.RndvRqIi.Local.FirstOrDefault(Function(x) x.RQ = lSpreadSheetInfoField.RQ AndAlso
                                                                            x.IC = lSpreadSheetInfoField.IC AndAlso
                                                                            x.ICNODE = lSpreadSheetInfoField.ICNODE AndAlso
                                                                            x.II = lSpreadSheetInfoField.II AndAlso
                                                                            x.IINODE = lSpreadSheetInfoField.IINODE)
                End If

            End If

            ' A missing link or info field yields an empty string rather than Nothing.
            If lInfoField Is Nothing Then
                Return String.Empty
            Else
                Return lInfoField.DSP_TITLE
            End If
        End Function

        ''' <summary>
        ''' A null DTO does nothing. Otherwise the caller's DTO has its ID cleared, and the link is
        ''' keyed from the parent entity's five key parts.
        ''' </summary>
        Friend Overloads Sub Create(ByVal aSpreadSheet As SpreadSheetDTO, ByVal aParent As RndvRqIi)

            If aSpreadSheet IsNot Nothing Then
                aSpreadSheet.ID = Nothing
                Dim lSpreadSheet As New Global.RnD.Model.EF.RndvRqIiSpreadSheet With {.RQ = aParent.RQ, .IC = aParent.IC, .ICNODE = aParent.ICNODE, .II = aParent.II, .IINODE = aParent.IINODE}
                AddOrUpdateInternal(aSpreadSheet, lSpreadSheet, Nothing)
            End If

        End Sub
        ''' <summary>
        ''' A DTO without an ID gives link ID 0. The parent's key parts are read with .Value, so any
        ''' of them being Nothing raises InvalidOperationException.
        ''' </summary>
        Friend Overloads Sub AddOrUpdate(ByVal aSpreadSheet As SpreadSheetDTO, ByVal aParent As InfoFieldDTO)
            If aSpreadSheet IsNot Nothing Then
                Dim lSpreadSheet As Global.RnD.Model.EF.RndvRqIiSpreadSheet = New Global.RnD.Model.EF.RndvRqIiSpreadSheet() With
                                                       {.ID = aSpreadSheet.ID.GetValueOrDefault(),
                                                        .RQ = aParent.ParentId.Value,
                                                        .IC = aParent.InfoCard.Value,
                                                        .ICNODE = aParent.InfoCardNodeNumber.Value,
                                                        .II = aParent.ID.Value,
                                                        .IINODE = aParent.InfoFieldNodeNumber.Value}

                AddOrUpdateInternal(aSpreadSheet, lSpreadSheet, Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Copies all five key parts from the link so the cell refers to the same info field as its
        ''' spreadsheet link.
        ''' </summary>
        Friend Overrides Sub SetParentLinkKeys(ByVal lRowCell As Global.RnD.Model.EF.RndvRqIiSpreadSheetCell, ByVal aParentLink As RndvRqIiSpreadSheet)
            lRowCell.RQ = aParentLink.RQ
            lRowCell.IC = aParentLink.IC
            lRowCell.ICNODE = aParentLink.ICNODE
            lRowCell.II = aParentLink.II
            lRowCell.IINODE = aParentLink.IINODE
        End Sub

        ''' <summary>
        ''' aInfoField must not be Nothing, since its SpreadSheet is read before the base is called.
        ''' </summary>
        Public Overloads Sub SetCell(aInfoField As InfoFieldDTO, aCellId As String, aCell As SheetCellDTO) Implements IRequestSpreadSheetInfoField.SetCell

            SetCellInternal(aInfoField.SpreadSheet, aCellId, aCell)
        End Sub

        Public Overloads Sub SetCells(aInfoField As InfoFieldDTO, aCellRangeId As String, aCells As List(Of List(Of SheetCellDTO))) Implements IRequestSpreadSheetInfoField.SetCells

            SetCellsInternal(aInfoField.SpreadSheet, aCellRangeId, aCells)
        End Sub

        ''' <summary>
        ''' Keeps at most one link per info field by removing the current one before adding.
        ''' SingleOrDefault throws if more than one link already matches the key.
        ''' </summary>
        Friend Overrides Sub AddSpreadSheetLinkUnique(ByVal aParentLink As RndvRqIiSpreadSheet)

            Dim lCurrent = Session.Context.RndvRqIiSpreadSheet.SingleOrDefault(Function(x) x.RQ = aParentLink.RQ AndAlso
                                                           x.IC = aParentLink.IC AndAlso
                                                           x.ICNODE = aParentLink.ICNODE AndAlso
                                                           x.II = aParentLink.II AndAlso
                                                           x.IINODE = aParentLink.IINODE)

            Remove(lCurrent)

            Session.Context.RndvRqIiSpreadSheet.AddFast(Session.Context, aParentLink)

        End Sub

        ''' <summary>
        ''' When aLogHistory is True, the cell returned by AddHistory replaces the argument and is
        ''' the one added.
        ''' </summary>
        Friend Overrides Sub AddWorkSheetCell(ByVal aRowCell As Global.RnD.Model.EF.RndvRqIiSpreadSheetCell, aWsRow As RndvSpreadSheetOpRow, Optional aLogHistory As Boolean = True)
            aRowCell = If(aLogHistory, AddHistory(aRowCell), aRowCell)
            ' With a row, the cell joins that row's navigation collection; without one, it is
            ' added straight to the context's cell set.
            If (aWsRow IsNot Nothing) Then
                aWsRow.RndvRqIiSpreadSheetCell.Add(aRowCell)
            Else
                Session.Context.RndvRqIiSpreadSheetCell.AddFast(Session.Context, aRowCell)
            End If

        End Sub
        ''' <summary>
        ''' ToList returns a new list, so a caller can change the row's collection while iterating
        ''' the result.
        ''' </summary>
        Friend Overrides Function GetSpreadSheetCells(ByVal aParent As RndvSpreadSheetOpRow) As List(Of Global.RnD.Model.EF.RndvRqIiSpreadSheetCell)

            Return aParent.RndvRqIiSpreadSheetCell.ToList()

        End Function
        ''' <summary>
        ''' Deletes the whole row only when asked to, when the row has no HEIGHT, and when the
        ''' tracked cells for that row number no more than the cells being removed. For example, 3
        ''' tracked cells and 3 in aWsCells remove the row; 4 tracked and 3 given remove only those
        ''' 3 cells.
        ''' </summary>
        Friend Overrides Sub RemoveWorkSheetRowOrCells(ByVal aWsRow As Global.RnD.Model.EF.RndvSpreadSheetOpRow, ByVal aWsCells As List(Of SheetCellValidationPair(Of RndvRqIiSpreadSheetCell, RndvSpreadSheetOpCellValidation)), ByVal aShouldDeleteRow As Boolean)
            If aShouldDeleteRow Then
                ' Counting uses Local, so only cells the context already tracks for this SS_ID,
                ' WS_ID and row ID are counted.
                If aWsRow.HEIGHT Is Nothing AndAlso Session.Context.RndvRqIiSpreadSheetCell.Local.AsEnumerable().Count(Function(x)
                                                                                                              Return x.SS_ID = aWsRow.SS_ID AndAlso
                                                                                                              x.WS_ID = aWsRow.WS_ID AndAlso
                                                                                                              x.ROW_ID = aWsRow.ID
                                                                                                          End Function) <= aWsCells.Count Then

                    RemoveWorkSheetRow(aWsRow)
                    Exit Sub
                End If
            End If
            ' For each cell, its validation, if any, is removed before the cell itself.
            For Each lSheetCell As SheetCellValidationPair(Of RndvRqIiSpreadSheetCell, RndvSpreadSheetOpCellValidation) In aWsCells
                If lSheetCell.Validation IsNot Nothing Then
                    RemoveCellValidation(lSheetCell.Validation)
                End If
                Session.Context.RndvRqIiSpreadSheetCell.RemoveFast(Session.Context, lSheetCell.Cell)

            Next

        End Sub
    End Class

End Namespace

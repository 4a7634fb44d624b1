' Stores the spreadsheet attached to a workflow info field on top of a generic operational
' spreadsheet base. Every spreadsheet header and cell carries the info field's five-part key: WF,
' IC, ICNODE, II and IINODE. Create and AddOrUpdate build a header with those keys and pass it to
' the base's AddOrUpdateInternal. The overrides below supply the entity-specific steps for that
' base: copying keys, adding or removing cells, and reading cells. Several lookups query the
' database first and then fall back to the context's Local cache, so entities that are added but
' not yet saved are still found.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Workflow
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet

Namespace Workflow
''' <summary>
    ''' Provides access to the <see cref="RndvWfIi"/> Spreadsheet
    ''' </summary>
    Public Class WorkflowSpreadSheetInfoField
        Inherits OperationalSpreadSheetBase(Of RndvWfIi, RndvWfIiSpreadSheet, RndvWfIiSpreadSheetCell)
        Implements IWorkflowSpreadSheetInfoField

        ''' <summary>
        ''' Backing field for the lazily created InfoFieldSpreadSheet; it stays Nothing until the
        ''' property is first read.
        ''' </summary>
        Private mInfoFieldSpreadSheet As InfoFieldSpreadSheet

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
        
        ''' <summary>
        ''' Return the Info Field spreadsheet
        ''' </summary>
        Private ReadOnly Property InfoFieldSpreadSheet As InfoFieldSpreadSheet
            Get
                ' Created on first read with the same Session, then reused for the lifetime of
                ' this object.
                If mInfoFieldSpreadSheet Is Nothing Then mInfoFieldSpreadSheet = New InfoFieldSpreadSheet(Session)
                Return mInfoFieldSpreadSheet
            End Get
        End Property
        
        ''' <summary>
        ''' Built once per type in the shared constructor and returned by GetSelector. It is kept as
        ''' an expression tree so a query provider can translate it instead of running it in memory.
        ''' </summary>
        Private Shared ReadOnly mSelector As Expression(Of Func(Of RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of RndvWfIiSpreadSheetCell))))
        
        Shared Sub New()
           ' Maps a worksheet to one cell collection per row, giving a sequence of collections
           ' rather than a flat list of cells.
           mSelector = Function(x) x.RndvSpreadSheetRow.Select(Of ICollection(Of RndvWfIiSpreadSheetCell))(Function(y) y.RndvWfIiSpreadSheetCell)
        End Sub
        
        Protected Overrides Function GetSelector() As Expression(Of Func(Of RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of RndvWfIiSpreadSheetCell))))
            Return mSelector
        End Function
        
        ''' <summary>
        ''' Copies an existing entity's spreadsheet onto the parent entity's keys. A Nothing
        ''' spreadsheet is ignored.
        ''' </summary>
        Friend Overloads Sub Create(aSpreadSheet As SpreadSheetDTO, aParent As RndvWfIi)
            If aSpreadSheet Is Nothing Then Exit Sub
            
            'set tabula rasa
            aSpreadSheet.ID = Nothing
            
            ' The new header gets no ID, only the five parent keys taken from aParent.
            Dim lSpreadSheet As New RndvWfIiSpreadSheet()
            With lSpreadSheet
                .WF = aParent.WF
                .IC = aParent.IC
                .ICNODE = aParent.ICNODE
                .II = aParent.II
                .IINODE = aParent.IINODE
            End With
            AddOrUpdateInternal(aSpreadSheet, lSpreadSheet, Nothing)
        End Sub
        
        ''' <summary>
        ''' Adds or updates the spreadsheet of an info field described by a DTO. A Nothing
        ''' spreadsheet is ignored.
        ''' </summary>
        Friend Overloads Sub AddOrUpdate(aSpreadSheet As SpreadSheetDTO, aParent As InfoFieldDTO)
            If aSpreadSheet Is Nothing Then Exit Sub
            
            ' A missing DTO ID becomes 0 through GetValueOrDefault. Each parent key is read with
            ' .Value, so a missing ParentId, InfoCard, node number or ID throws before anything is
            ' saved.
            Dim lSpreadSheet As New RndvWfIiSpreadSheet() With {
                .ID = aSpreadSheet.ID.GetValueOrDefault(),
                .WF = aParent.ParentId.Value,
                .IC = aParent.InfoCard.Value,
                .ICNODE = aParent.InfoCardNodeNumber.Value,
                .II = aParent.ID.Value,
                .IINODE = aParent.InfoFieldNodeNumber.Value
            }
            AddOrUpdateInternal(aSpreadSheet, lSpreadSheet, Nothing)
        End Sub
        
        ''' <summary>
        ''' Gives a cell the same five keys as its spreadsheet header, so the cell points at the
        ''' same info field. SS_ID is not set here.
        ''' </summary>
        Friend Overrides Sub SetParentLinkKeys(lRowCell As RndvWfIiSpreadSheetCell, aParentLink As RndvWfIiSpreadSheet)
            With lRowCell
                .WF = aParentLink.WF
                .IC = aParentLink.IC
                .ICNODE = aParentLink.ICNODE
                .II = aParentLink.II
                .IINODE = aParentLink.IINODE
            End With
        End Sub
        
        ''' <summary>
        ''' Thin wrapper that passes the info field's spreadsheet DTO to the base. aInfoField must
        ''' not be Nothing.
        ''' </summary>
        Public Sub SetCell(aInfoField As InfoFieldDTO, aCellId As String, aCell As SheetCellDTO) Implements IWorkflowSpreadSheetInfoField.SetCell
            SetCellInternal(aInfoField.SpreadSheet, aCellId, aCell)
        End Sub
        
        ''' <summary>
        ''' Same as SetCell, but for a cell range addressed by aCellRangeId with a grid of cells
        ''' given as rows of columns.
        ''' </summary>
        Public Sub SetCells(aInfoField As InfoFieldDTO, aCellRangeId As String, aCells As List(Of List(Of SheetCellDTO))) Implements IWorkflowSpreadSheetInfoField.SetCells
            SetCellsInternal(aInfoField.SpreadSheet, aCellRangeId, aCells)
        End Sub
        
        ''' <summary>
        ''' Replaces any stored header that has the same five keys with aParentLink. SingleOrDefault
        ''' throws if more than one header matches.
        ''' </summary>
        Friend Overrides Sub AddSpreadSheetLinkUnique(aParentLink As RndvWfIiSpreadSheet)
            'this should not happen
            Dim lSpreadSheet As RndvWfIiSpreadSheet = Session.Context.RndvWfIiSpreadSheet.SingleOrDefault(Function(x) x.WF = aParentLink.WF AndAlso
                                                                                                x.IC = aParentLink.IC AndAlso
                                                                                                x.ICNODE = aParentLink.ICNODE AndAlso
                                                                                                x.II = aParentLink.II AndAlso
                                                                                                x.IINODE = aParentLink.IINODE)
            Remove(lSpreadSheet)
            Session.Context.RndvWfIiSpreadSheet.AddFast(Session.Context, aParentLink)
        End Sub
        
        Friend Overrides Sub AddWorkSheetCell(aRowCell As RndvWfIiSpreadSheetCell, aWsRow As RndvSpreadSheetOpRow, Optional aLogHistory As Boolean = True)
            ' History is recorded by default. The cell returned by AddHistory replaces the
            ' original, so the returned entity is the one that gets stored.
            aRowCell = If(aLogHistory, AddHistory(aRowCell), aRowCell)
            
            ' With a row, the cell joins the row's navigation collection. Without a row, it is
            ' added to the context directly.
            If aWsRow IsNot Nothing Then
                aWsRow.RndvWfIiSpreadSheetCell.Add(aRowCell)
            Else
                Session.Context.RndvWfIiSpreadSheetCell.AddFast(Session.Context, aRowCell)
            End If
        End Sub
        
        ''' <summary>
        ''' Copies the row's cells into a new list, so later changes to the list do not touch the
        ''' navigation collection.
        ''' </summary>
        Friend Overrides Function GetSpreadSheetCells(aParent As RndvSpreadSheetOpRow) As List(Of RndvWfIiSpreadSheetCell)
            Return aParent.RndvWfIiSpreadSheetCell.ToList()
        End Function
        
        ''' <summary>
        ''' When aLocal is true, searches only entities the context already tracks in memory,
        ''' including unsaved ones. Otherwise it queries the database, which does not see unsaved
        ''' additions.
        ''' </summary>
        Protected Overrides Function GetCells(aId As Decimal, aLocal As Boolean) As List(Of RndvWfIiSpreadSheetCell)
            Dim lDBSpreadSheet = If(Not aLocal, Session.Context.RndvWfIiSpreadSheetCell.Where(Function(x) x.SS_ID.Equals(aId)) _
                                                                                       , Session.Context.RndvWfIiSpreadSheetCell.Local.Where(Function(x) x.SS_ID.Equals(aId)))
            Return lDBSpreadSheet.ToList
        End Function
        
        ''' <summary>
        ''' Returns the display title of the info field that owns the cell. The header is matched on
        ''' WF, IC, II, IINODE and the cell's SS_ID; ICNODE is not compared.
        ''' </summary>
        Protected Overrides Function GetCellName(aCell As RndvWfIiSpreadSheetCell) As String
            Dim lSpreadSheet As RndvWfIiSpreadSheet = Session.Context.RndvWfIiSpreadSheet.FirstOrDefault(Function(x) x.WF = aCell.WF AndAlso
                                                                                                x.IC = aCell.IC AndAlso
                                                                                                x.II = aCell.II AndAlso
                                                                                                x.IINODE = aCell.IINODE AndAlso
                                                                                                x.ID = aCell.SS_ID)
            Dim lRow As RndvWfIi
            ' A header found in the database leads to a database lookup of the owning info field
            ' row.
            If lSpreadSheet Is Nothing Then
                lRow = Nothing
            Else
                lRow = Session.Context.RndvWfIi.FirstOrDefault(Function(x) x.WF = lSpreadSheet.WF AndAlso
                                                                            x.IC = lSpreadSheet.IC AndAlso
                                                                            x.ICNODE = lSpreadSheet.ICNODE AndAlso
                                                                            x.II = lSpreadSheet.II AndAlso
                                                                            x.IINODE = lSpreadSheet.IINODE)
            End If
            
            ' The Local cache is searched only when the database had no header. If a header was
            ' found but its row was not, the row is not searched for again locally.
            If lSpreadSheet Is Nothing Then
                lSpreadSheet = Session.Context.RndvWfIiSpreadSheet.Local.FirstOrDefault(Function(x) x.WF = aCell.WF AndAlso
                                                                                        x.IC = aCell.IC AndAlso
                                                                                        x.II = aCell.II AndAlso
                                                                                        x.IINODE = aCell.IINODE AndAlso
                                                                                        x.ID = aCell.SS_ID)
                If lSpreadSheet IsNot Nothing Then
                    lRow = Session.Context.RndvWfIi.Local.FirstOrDefault(Function(x) x.WF = lSpreadSheet.WF AndAlso
                                                                                        x.IC = lSpreadSheet.IC AndAlso
                                                                                        x.ICNODE = lSpreadSheet.ICNODE AndAlso
                                                                                        x.II = lSpreadSheet.II AndAlso
                                                                                        x.IINODE = lSpreadSheet.IINODE)
                End If
            End If
            
            ' Returns an empty string when no owning row was found either way.
            Return If(lRow Is Nothing, String.Empty, lRow.DSP_TITLE)
        End Function
        
        ''' <summary>
        ''' Removes the whole row or just the listed cells. For example, with 3 tracked cells in the
        ''' row and 3 pairs passed, the row goes; with 4 tracked and 3 passed, only those 3 cells
        ''' go.
        ''' </summary>
        Friend Overrides Sub RemoveWorkSheetRowOrCells(aWsRow As RndvSpreadSheetOpRow, aWsCells As List(Of SheetCellValidationPair(Of RndvWfIiSpreadSheetCell, RndvSpreadSheetOpCellValidation)), aShouldDeleteRow As Boolean)
            Dim lWsRow As RndvSpreadSheetOpRow = aWsRow
            
            ' Deletes the row only when asked to, when the row has no explicit HEIGHT, and when no
            ' tracked cell would be left in it. Only cells in the Local cache are counted.
            If aShouldDeleteRow AndAlso Not lWsRow.HEIGHT.HasValue AndAlso
             Session.Context.RndvWfIiSpreadSheetCell.Local.AsEnumerable().Count(Function(x) x.SS_ID = lWsRow.SS_ID AndAlso
                                                                                x.WS_ID = lWsRow.WS_ID AndAlso
                                                                                x.ROW_ID = lWsRow.ID) <= aWsCells.Count Then
                MyBase.RemoveWorkSheetRow(lWsRow)
            Else
                For Each lPair As SheetCellValidationPair(Of RndvWfIiSpreadSheetCell, RndvSpreadSheetOpCellValidation) In aWsCells
                    ' Each cell's validation, if any, is removed before the cell itself.
                    If lPair.Validation IsNot Nothing Then MyBase.RemoveCellValidation(lPair.Validation)
                    Session.Context.RndvWfIiSpreadSheetCell.RemoveFast(Session.Context, lPair.Cell)
                Next
            End If 
        End Sub
    End Class
End Namespace

' Links spreadsheets to plate information fields and stores their cells, supplying the
' entity-specific parts that the generic operational spreadsheet base relies on. These parts are
' the row-to-cell selector, cell naming, copying link keys onto cells, and adding or removing
' links, cells and rows in the session context. Create and AddOrUpdate build a link record from an
' info field entity or DTO and hand it to AddOrUpdateInternal, while SetCell and SetCells forward
' to the base with the info field's spreadsheet. The link's composite key (PL, IC, ICNODE, II,
' IINODE) is the state that ties links, cells and info fields together.
Imports RnD.BusinessLayer.Interfaces.Plate
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports System.Linq.Expressions
Imports System.Data.Entity
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.EF.Plate
Imports RnD.Common.Enums
Imports RnD.Common.Logger.Attributes
Imports RnD.Common.Logger.Constants
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.InfoCard
Imports RnD.Model.EF.Common.ExpressionVisitor
Imports RnD.BusinessLayer.Formulas.Interfaces
Imports System.ComponentModel

Namespace Plate

#Region "Information field"
    ''' <summary>
    ''' <remarks>
    ''' Holds/handles all types of Plate Information field's SpreadSheets.
    ''' </remarks>
    ''' </summary>
    Public Class PlateSpreadSheetInfoField

        Inherits OperationalSpreadSheetBase(Of RndvPlIi, RndvPlIiSpreadSheet, RndvPlIiSpreadSheetCell)
        Implements IPlateSpreadSheetInfoField


#Region "Declarations"
        ''' <summary>
        ''' Maps a worksheet to the info field cell collections of each of its rows; it has no
        ''' instance state, so one shared expression is returned by GetSelector for every instance.
        ''' </summary>
        Private Shared ReadOnly mSelector As Expression(Of Func(Of RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of RndvPlIiSpreadSheetCell)))) = Function(x) x.RndvSpreadSheetRow.Select(Function(y) y.RndvPlIiSpreadSheetCell)

        Private mInfoFieldSpreadSheet As InfoFieldSpreadSheet
#End Region


#Region "Constructor"
        Sub New(aSession As EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)

        End Sub
#End Region


#Region "Properties"
        Private ReadOnly Property InfoFieldSpreadSheet As InfoFieldSpreadSheet
            Get
                ' Created on first access and bound to this instance's session, so later reads
                ' reuse the same object.
                If mInfoFieldSpreadSheet Is Nothing Then mInfoFieldSpreadSheet = New InfoFieldSpreadSheet(Me.Session)
                Return mInfoFieldSpreadSheet
            End Get
        End Property
#End Region


#Region "Methods"
#Region "Overrides"


        Protected Overrides Function GetSelector() As System.Linq.Expressions.Expression(Of System.Func(Of RndvSpreadSheetOpWs, System.Collections.Generic.IEnumerable(Of System.Collections.Generic.ICollection(Of RndvPlIiSpreadSheetCell))))
            Return mSelector
        End Function


        Protected Overrides Function GetCellName(ByVal aCell As RndvPlIiSpreadSheetCell) As String
            ' The link is matched on PL, IC, II, IINODE and the cell's SS_ID, but not ICNODE; the
            ' info field lookup that follows does include ICNODE.
            Dim lParent As RndvPlIiSpreadSheet = Session.Context.RndvPlIiSpreadSheet.FirstOrDefault(Function(x) x.PL = aCell.PL AndAlso x.IC = aCell.IC AndAlso x.II = aCell.II AndAlso x.IINODE = aCell.IINODE AndAlso x.ID = aCell.SS_ID)
            ' The database is queried for the info field only when the link was found there.
            Dim lInfoField As RndvPlIi = If(lParent Is Nothing, Nothing, Session.Context.RndvPlIi.FirstOrDefault(Function(x) x.PL = lParent.PL AndAlso x.IC = lParent.IC AndAlso x.ICNODE = lParent.ICNODE AndAlso x.II = lParent.II AndAlso x.IINODE = lParent.IINODE))

            ' Falls back to entities tracked in the context but not yet saved, so a link and info
            ' field added in the same unit of work still give a name.
            If lParent Is Nothing Then
                lParent = Session.Context.RndvPlIiSpreadSheet.Local.FirstOrDefault(Function(x) x.PL = aCell.PL AndAlso x.IC = aCell.IC AndAlso x.II = aCell.II AndAlso x.IINODE = aCell.IINODE AndAlso x.ID = aCell.SS_ID)
                If lParent IsNot Nothing Then
                    lInfoField = Session.Context.RndvPlIi.Local.FirstOrDefault(Function(x) x.PL = lParent.PL AndAlso x.IC = lParent.IC AndAlso x.ICNODE = lParent.ICNODE AndAlso x.II = lParent.II AndAlso x.IINODE = lParent.IINODE)
                End If
            End If

            ' An empty string is returned when neither the database nor the tracked entities hold
            ' a matching info field.
            If lInfoField Is Nothing Then Return String.Empty Else Return lInfoField.DSP_TITLE

        End Function

        ''' <summary>
        ''' <para>Plate SpreadSheet link handling method in case of new Information field creation. Info field should be already created.</para>
        ''' <para>Creates link record with all reference keys copied from main entity</para>
        ''' </summary>
        ''' <param name="aSpreadSheet">Information field attributes DTO (<see cref="FormStructure.InfoFieldSpreadSheet">Attributes</see>, <see cref="FormStructure.RndvSpreadSheetOp">Operational</see>, <see cref="FormStructure.SpreadSheet">Report</see> types</param>
        Friend Overloads Sub Create(aSpreadSheet As RnD.BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO, aParent As RndvPlIi)
            ' A null spreadsheet is ignored silently; aParent must not be Nothing, because its
            ' keys are read without a check.
            If aSpreadSheet Is Nothing Then Return
            ' The ID on the caller's DTO is cleared, so the object passed in is modified and no
            ' existing ID is carried into the new link.
            aSpreadSheet.ID = Nothing
            Dim lLink = New RndvPlIiSpreadSheet With {.PL = aParent.PL, .IC = aParent.IC, .ICNODE = aParent.ICNODE, .II = aParent.II, .IINODE = aParent.IINODE}
            Me.AddOrUpdateInternal(aSpreadSheet, lLink, Nothing)
        End Sub

        ''' <summary>
        ''' <para>Plate SpreadSheet link handling method in case of new Information field creation. Info field should be already created.</para>
        ''' <para>Creates link record with all reference keys copied from main entity</para>
        ''' </summary>
        ''' <param name="aSpreadSheet">Information field attributes DTO (<see cref="FormStructure.InfoFieldSpreadSheet">Attributes</see>, <see cref="FormStructure.RndvSpreadSheetOp">Operational</see>, <see cref="FormStructure.SpreadSheet">Report</see> types</param>
        ''' <param name="aParent">Information field attributes DTO</param>
        ''' <remarks>Do not changes input object</remarks>
        Friend Overloads Sub AddOrUpdate(aSpreadSheet As RnD.BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO, aParent As RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO)
            If aSpreadSheet Is Nothing Then Return

            ' A DTO without an ID yields link ID 0 through GetValueOrDefault; the DTO's ParentId,
            ' InfoCard, InfoCardNodeNumber, Id and InfoFieldNodeNumber become PL, IC, ICNODE, II
            ' and IINODE.
            Dim lLink = New RndvPlIiSpreadSheet With {.ID = aSpreadSheet.ID.GetValueOrDefault(), .PL = aParent.ParentId, .IC = aParent.InfoCard,
            .ICNODE = aParent.InfoCardNodeNumber, .II = aParent.Id, .IINODE = aParent.InfoFieldNodeNumber}
            Me.AddOrUpdateInternal(aSpreadSheet, lLink, Nothing)
        End Sub
        ''' <summary>
        ''' Copies all five key parts so that each cell points to the same info field as its link.
        ''' </summary>
        Friend Overrides Sub SetParentLinkKeys(lRowCell As RndvPlIiSpreadSheetCell, aParentLink As RndvPlIiSpreadSheet)
            lRowCell.PL = aParentLink.PL
            lRowCell.IC = aParentLink.IC
            lRowCell.ICNODE = aParentLink.ICNODE
            lRowCell.II = aParentLink.II
            lRowCell.IINODE = aParentLink.IINODE
        End Sub

        ''' <summary>
        ''' aInfoField must not be Nothing; only its SpreadSheet is passed on.
        ''' </summary>
        Public Sub SetCell(aInfoField As RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO, aCellId As String, aCell As RnD.BusinessLayer.Interfaces.Model.SpreadSheet.SheetCellDTO) Implements IPlateSpreadSheetInfoField.SetCell
            SetCellInternal(aInfoField.SpreadSheet, aCellId, aCell)
        End Sub

        Public Sub SetCells(aInfoField As RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO, aCellRangeId As String, aCells As List(Of List(Of RnD.BusinessLayer.Interfaces.Model.SpreadSheet.SheetCellDTO))) Implements IPlateSpreadSheetInfoField.SetCells
            SetCellsInternal(aInfoField.SpreadSheet, aCellRangeId, aCells)
        End Sub

        Friend Overrides Sub AddSpreadSheetLinkUnique(aParentLink As RndvPlIiSpreadSheet)
            ' The lookup uses the key without ID, so a prior link for the same info field is
            ' removed before the new one is added; SingleOrDefault throws if more than one such
            ' link exists.
            Dim lLinkExists As RndvPlIiSpreadSheet = Session.Context.RndvPlIiSpreadSheet.SingleOrDefault(Function(x) x.PL = aParentLink.PL AndAlso x.IC = aParentLink.IC AndAlso x.ICNODE = aParentLink.ICNODE AndAlso x.II = aParentLink.II AndAlso x.IINODE = aParentLink.IINODE)
            Remove(lLinkExists)
            Session.Context.RndvPlIiSpreadSheet.AddFast(Session.Context, aParentLink)
        End Sub

        Friend Overrides Sub AddWorkSheetCell(aRowCell As RndvPlIiSpreadSheetCell, aWsRow As RndvSpreadSheetOpRow, Optional aLogHistory As Boolean = True)
            ' When history is logged, the object returned by AddHistory is the one that gets
            ' added, not the original cell.
            aRowCell = If(aLogHistory, AddHistory(aRowCell), aRowCell)
            ' With a row, the cell is attached through the row's navigation collection; without
            ' one, it is added straight to the context's cell set.
            If aWsRow IsNot Nothing Then
                aWsRow.RndvPlIiSpreadSheetCell.Add(aRowCell)
            Else
                Session.Context.RndvPlIiSpreadSheetCell.AddFast(Session.Context, aRowCell)
            End If
        End Sub


        Friend Overrides Function GetSpreadSheetCells(aParent As RndvSpreadSheetOpRow) As List(Of RndvPlIiSpreadSheetCell)
            ' Returns a snapshot list, so callers can change the row's collection while iterating
            ' the result.
            Return aParent.RndvPlIiSpreadSheetCell.ToList
        End Function

        Friend Overrides Sub RemoveWorkSheetRowOrCells(aWsRow As RndvSpreadSheetOpRow, aWsCells As List(Of SheetCellValidationPair(Of RndvPlIiSpreadSheetCell, RndvSpreadSheetOpCellValidation)), aShouldDeleteRow As Boolean)
            ' The whole row goes only when deletion is requested, the row has no HEIGHT and the
            ' tracked cells for that row number no more than those being removed. For example,
            ' with 3 tracked cells, removing 3 removes the row, while removing 2 removes just
            ' those cells. Only tracked entities are counted.
            If aShouldDeleteRow AndAlso aWsRow.HEIGHT Is Nothing AndAlso Me.Session.Context.RndvPlIiSpreadSheetCell.Local.AsEnumerable().Count(Function(x) x.SS_ID = aWsRow.SS_ID AndAlso x.WS_ID = aWsRow.WS_ID AndAlso x.ROW_ID = aWsRow.ID) <= aWsCells.Count Then
                MyBase.RemoveWorkSheetRow(aWsRow)
            Else
                For Each lCellPair In aWsCells
                    ' Each cell's validation, when present, is removed before the cell itself.
                    If lCellPair.Validation IsNot Nothing Then Me.RemoveCellValidation(lCellPair.Validation)
                    Me.Session.Context.RndvPlIiSpreadSheetCell.RemoveFast(Me.Session.Context, lCellPair.Cell)
                Next
            End If
        End Sub

#End Region

#End Region


    End Class

#End Region


End Namespace

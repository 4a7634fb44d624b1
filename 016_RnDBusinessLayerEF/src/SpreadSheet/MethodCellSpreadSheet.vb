' Adapts the shared configurational spreadsheet logic to method cells, whose spreadsheet cells are
' keyed by method (MT) and VERSION and linked to a spreadsheet record that names the owning CELL.
' The overrides supply the row-to-cell selector, parent key propagation, link replacement, cell
' insertion and removal, and the measurement-range fields that round-trip between the DTO and the
' spreadsheet columns. Lookups query the database first and then fall back to entities held only
' in the context's Local cache, so unsaved rows still resolve. OnCreateNewVersionOrCopy clears
' spreadsheet IDs, so a later AddOrUpdate builds each link with ID 0.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace SpreadSheet

  Public Class MethodCellSpreadSheet
    Inherits ConfigurationalSpreadSheetBase(Of RnD.Model.EF.RndvMtCell, RnD.Model.EF.RndvMtCellSpreadSheet,
       RnD.Model.EF.RndvMtCellSpreadSheetCell)

#Region "Constructors"

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Built once by the shared constructor; maps a worksheet to the method-cell collection of each
    ''' of its rows, kept as an expression tree so a LINQ provider can translate it.
    ''' </summary>
    Private Shared mSelector As Expressions.Expression(Of Func(Of RndvSpreadSheetCoWs, IEnumerable(Of ICollection(Of RndvMtCellSpreadSheetCell))))

    Shared Sub New()
      mSelector =
          Function(x) x.RndvSpreadSheetRow.Select(Function(y) y.RndvMtCellSpreadSheetCell)
    End Sub

    Protected Overrides Function GetSelector() As _
        Expressions.Expression(Of Func(Of RndvSpreadSheetCoWs, IEnumerable(Of ICollection(Of RndvMtCellSpreadSheetCell))))
      Return mSelector
    End Function

    ''' <summary>
    ''' Resolves the name in two hops: the cell's MT, VERSION and SS_ID find the spreadsheet link,
    ''' and the link's CELL then finds the RndvMtCell whose DSP_TITLE is returned.
    ''' </summary>
    Protected Overrides Function GetCellName(ByVal aCell As RndvMtCellSpreadSheetCell) As String
      Dim lParentLink =
          Me.Session.Context.RndvMtCellSpreadSheet.FirstOrDefault _
              (Function(x) x.MT = aCell.MT AndAlso x.VERSION = aCell.VERSION AndAlso x.ID = aCell.SS_ID)
      Dim lPredefinedCell As RndvMtCell = Nothing
      If lParentLink IsNot Nothing Then
        lPredefinedCell =
            Me.Session.Context.RndvMtCell.FirstOrDefault(
                Function(x) x.MT = lParentLink.MT AndAlso x.VERSION = lParentLink.VERSION AndAlso x.CELL = lParentLink.CELL)
      End If
      ' Local is consulted only when no saved link matched; a saved link whose cell is not found
      ' in the database yields an empty name.
      If lParentLink Is Nothing Then
        lParentLink = Me.Session.Context.RndvMtCellSpreadSheet.Local.FirstOrDefault _
            (Function(x) x.MT = aCell.MT AndAlso x.VERSION = aCell.VERSION AndAlso x.ID = aCell.SS_ID)
        If lParentLink IsNot Nothing Then
          lPredefinedCell = Me.Session.Context.RndvMtCell.Local.FirstOrDefault _
              (Function(x) x.MT = lParentLink.MT AndAlso x.VERSION = lParentLink.VERSION AndAlso
                           x.CELL = lParentLink.CELL)
        End If
      End If
      If lPredefinedCell Is Nothing Then
        Return String.Empty
      End If
      Return lPredefinedCell.DSP_TITLE
    End Function

    ''' <summary>
    ''' Does nothing when the DTO has no spreadsheet; a null spreadsheet ID becomes 0, and a null
    ''' CellId throws on .Value.
    ''' </summary>
    Friend Overloads Sub AddOrUpdate(ByVal aParent As MethodDefinitionMethodCellDTO, _
                                     ByVal aParentId As Decimal, _
                                     ByVal aParentVersion As Decimal)
      If aParent.SpreadSheet Is Nothing = False Then
        Dim lSpreadSheet As RndvMtCellSpreadSheet = _
            New RndvMtCellSpreadSheet() With _
            {.ID = aParent.SpreadSheet.ID.GetValueOrDefault(), .MT = aParentId,
             .VERSION = aParentVersion, .CELL = aParent.CellId.Value}
        AddOrUpdateInternal(aParent.SpreadSheet, lSpreadSheet, Nothing)
      End If
    End Sub

    ''' <summary>
    ''' Only MT and VERSION are copied; the link's ID and CELL are not touched here.
    ''' </summary>
    Friend Overrides Sub SetParentLinkKeys _
        (ByVal lRowCell As RndvMtCellSpreadSheetCell, ByVal aParentLink As RndvMtCellSpreadSheet)
      lRowCell.MT = aParentLink.MT
      lRowCell.VERSION = aParentLink.VERSION
    End Sub

    ''' <summary>
    ''' For spreadsheet-typed cells without a loaded spreadsheet, the stored cell's spreadsheet is
    ''' fetched by method, version and cell ID before its ID is cleared.
    ''' </summary>
    Friend Sub OnCreateNewVersionOrCopy(ByVal aMethodCells As List(Of MethodDefinitionMethodCellDTO))
      For Each lCell In aMethodCells
        If lCell.CellType = CellType.SpreadSheet Then
          If lCell.SpreadSheet Is Nothing Then
            lCell.SpreadSheet = GetSpreadSheet(Me.Session.Context.RndvMtCell.FindFast(Me.Session.Context,
                                                                                      lCell.Method.Value,
                                                                                      lCell.Version.Value,
                                                                                      lCell.CellId.Value))
          End If
          lCell.SpreadSheet.ID = Nothing
        End If
      Next
    End Sub

    ''' <summary>
    ''' Leaves the spreadsheet columns unchanged when no measurement ranges are given; HasHeaders
    ''' True is stored as "1", False as Nothing.
    ''' </summary>
    Protected Overrides Sub UpdateCustomContent _
        (ByVal aSs As RndvSpreadSheetCo, ByVal aCustom As SpreadSheetCustomDTO)
      Dim lMr = aCustom.MeasurementRanges
      If lMr IsNot Nothing Then
        aSs.COMP_COL = lMr.ComponentColumn
        aSs.COMP_ID = lMr.Component
        aSs.COMP_TP = lMr.ComponentType
        aSs.DILUTION = lMr.Dilution
        aSs.DILUTION_TP = lMr.DilutionType
        aSs.HEADER = If(lMr.HasHeaders, "1", Nothing)
        aSs.TARGET_COL = lMr.Target
      End If
    End Sub

    ''' <summary>
    ''' Keeps at most one link per MT, VERSION and CELL by removing the existing one before adding;
    ''' SingleOrDefault throws if the database already holds two.
    ''' </summary>
    Friend Overrides Sub AddSpreadSheetLinkUnique(ByVal aParentLink As RndvMtCellSpreadSheet)
      Dim lExisting =
          Me.Session.Context.RndvMtCellSpreadSheet.SingleOrDefault _
              (Function(x) x.MT = aParentLink.MT AndAlso x.VERSION = aParentLink.VERSION _
                           AndAlso x.CELL = aParentLink.CELL)
      Remove(lExisting)
      Me.Session.Context.RndvMtCellSpreadSheet.AddFast _
          (Me.Session.Context, aParentLink)
    End Sub

    ''' <summary>
    ''' With a row, the cell is attached through the row's navigation collection; without one, it is
    ''' added straight to the set.
    ''' </summary>
    Friend Overrides Sub AddWorkSheetCell _
        (ByVal aRowCell As RndvMtCellSpreadSheetCell, ByVal aWsRow As RndvSpreadSheetCoRow, _
         Optional ByVal aLogHistory As Boolean = True)
      If aWsRow IsNot Nothing Then
        aWsRow.RndvMtCellSpreadSheetCell.Add(aRowCell)
      Else
        Me.Session.Context.RndvMtCellSpreadSheetCell.AddFast(Me.Session.Context, aRowCell)
      End If
      ' History is recorded only when aLogHistory is True, which is the default.
      aRowCell =
          If(aLogHistory, MyBase.AddHistory(aRowCell), aRowCell)
    End Sub

    Friend Overrides Function GetSpreadSheetCells(ByVal aParent As RndvSpreadSheetCoRow) _
        As List(Of RndvMtCellSpreadSheetCell)
      Return aParent.RndvMtCellSpreadSheetCell.ToList()
    End Function

    ''' <summary>
    ''' Mirrors UpdateCustomContent: only a HEADER of exactly "1" reads back as HasHeaders True.
    ''' </summary>
    Protected Overrides Function GetSpreadSheetDTO _
        (ByVal aSpreadSheet As RndvSpreadSheetCo, ByRef aHasDependentFormulas As Boolean) _
        As SpreadSheetDTO
      Dim lSS = MyBase.GetSpreadSheetDTO(aSpreadSheet, aHasDependentFormulas)
      lSS.Custom.MeasurementRanges =
          New MeasurementRangesConfig() With
          {
              .Component = aSpreadSheet.COMP_ID,
              .ComponentColumn = aSpreadSheet.COMP_COL,
              .ComponentType = aSpreadSheet.COMP_TP,
              .Dilution = aSpreadSheet.DILUTION,
              .DilutionType = aSpreadSheet.DILUTION_TP,
              .HasHeaders = (aSpreadSheet.HEADER IsNot Nothing AndAlso aSpreadSheet.HEADER.Equals("1")),
              .Target = aSpreadSheet.TARGET_COL}
      Return lSS
    End Function

    Friend Overrides Sub RemoveWorkSheetRowOrCells(ByVal aWsRow As RndvSpreadSheetCoRow,
        ByVal aWsCells As List(Of SheetCellValidationPair(Of RndvMtCellSpreadSheetCell, RndvSpreadSheetCoCellValidation)),
        ByVal aShouldDeleteRow As Boolean)
      ' The whole row is removed only when deletion is requested, the row has no HEIGHT, and the
      ' cached cells in that row do not outnumber the cells being removed; for example, 3 cached
      ' cells and 3 passed removes the row and returns without per-cell removal.
      If aShouldDeleteRow Then
        If aWsRow.HEIGHT Is Nothing Then
          If Me.Session.Context.RndvMtCellSpreadSheetCell.Local.AsEnumerable().Count(Function(x) x.SS_ID = aWsRow.SS_ID AndAlso
                                                                          x.WS_ID = aWsRow.WS_ID AndAlso x.ROW_ID = aWsRow.ID) <= aWsCells.Count Then
            MyBase.RemoveWorkSheetRow(aWsRow)
            Return
          End If
        End If
      End If
      ' Otherwise each cell's validation is removed first, when present, and then the cell itself.
      For Each lCellVal In aWsCells
        If lCellVal.Validation Is Nothing = False Then
          MyBase.RemoveCellValidation(lCellVal.Validation)
        End If
        Me.Session.Context.RndvMtCellSpreadSheetCell.RemoveFast(Me.Session.Context, lCellVal.Cell)
      Next
    End Sub

#End Region 'Methods

  End Class

End Namespace

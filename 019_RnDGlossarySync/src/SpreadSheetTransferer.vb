' Copies one spreadsheet layout, with its worksheets, columns, rows, cell validations and names,
' from a source unit of work into a target one under a newly drawn spreadsheet id.
' TransferSpreadSheet reads the source spreadsheet and gives its copy the new id. It then walks
' each source worksheet and hands it to helpers that copy the worksheet and the records selected
' by its SS_ID and ID. Each copy comes from a GetShallowCopy function, and only its SS_ID is then
' changed, so worksheet, column, row and validation ids stay as in the source. Records go to the
' target repositories through Create, and this class calls no save on either unit of work.
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Public Class SpreadSheetTransferer
    Implements ISpreadSheetTransferer

    ''' <summary>
    ''' Only read from: every use of the source unit of work here is a Read query.
    ''' </summary>
    Private Property SourceUnitOfWork As IUnitOfWork
    ''' <summary>
    ''' Only written to: it supplies the new spreadsheet id and receives every Create call.
    ''' </summary>
    Private Property TargetUnitOfWork As IUnitOfWork

    Public Sub New(aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork)
        SourceUnitOfWork = aSourceUoW
        TargetUnitOfWork = aTargetUoW
    End Sub

    ''' <summary>
    ''' Returns the target spreadsheet id. Example: source id 42 is passed and the target sequence
    ''' yields 1001. The spreadsheet is created as 1001, a worksheet (SS_ID 42, ID 3) becomes (1001,
    ''' 3), and its column (42, 3, ID 5) becomes (1001, 3, 5). The function returns 1001.
    ''' </summary>
    Public Function TransferSpreadSheet(aSpreadsheetIdFromSource As Decimal) As Decimal Implements ISpreadSheetTransferer.TransferSpreadSheet

        ' Drawn from the target's sequence for the spreadsheet entity before the source is read,
        ' so the copy never keeps the source id.
        Dim lSpreadsheetIdForTarget = TargetUnitOfWork.GetSequence(Of RndvSpreadSheetCo)()

        Dim lSpreadSheetFromSource = SourceUnitOfWork.SpreadSheetCoRepository.Read().Where(Function(x) x.ID = aSpreadsheetIdFromSource).FirstOrDefault()

        ' FirstOrDefault yields Nothing when no row has this id. The version slot of the message
        ' is left blank because spreadsheets carry no version here.
        If lSpreadSheetFromSource Is Nothing Then Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.SpreadSheet.ToString(), aSpreadsheetIdFromSource.ToString(), "")

        Dim lNewSpreadSheet = GetShallowCopyRndvSpreadSheetCo(lSpreadSheetFromSource)
        ' Replaces the ID that the shallow copy took over from the source.
        lNewSpreadSheet.ID = lSpreadsheetIdForTarget

        TargetUnitOfWork.SpreadSheetCoRepository.Create(lNewSpreadSheet)

        Dim lSpreadSheetCoWsesFromSource = SourceUnitOfWork.SpreadSheetCoWsRepository.Read().Where(Function(x) x.SS_ID = aSpreadsheetIdFromSource).ToList()

        ' A spreadsheet with no worksheets raises the same message as a missing one. At this point
        ' the spreadsheet copy has already been passed to Create.
        If lSpreadSheetCoWsesFromSource.Count = 0 Then Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.SpreadSheet.ToString(), aSpreadsheetIdFromSource.ToString(), "")

        For Each lSpreadsheetWorkSheet In lSpreadSheetCoWsesFromSource

            ' The worksheet is created before its children are copied. All four helpers get the
            ' source worksheet, because its source SS_ID and ID are what select the children in
            ' the source.
            TransferSpreadSheetCoWsAssociatedData(lSpreadsheetWorkSheet, lSpreadsheetIdForTarget)

            TransferSpreadSheetCoColumnAssociatedData(lSpreadsheetWorkSheet, lSpreadsheetIdForTarget)

            TransferSpreadSheetCoRowAssociatedData(lSpreadsheetWorkSheet, lSpreadsheetIdForTarget)

            TransferSpreadSheetCoCellValidationAssociatedData(lSpreadsheetWorkSheet, lSpreadsheetIdForTarget)

        Next

        ' Names are matched on the spreadsheet id alone, so they are copied once per spreadsheet.
        TransferSpreadSheetCoNameAssociatedData(aSpreadsheetIdFromSource, lSpreadsheetIdForTarget)

        Return lSpreadsheetIdForTarget
    End Function

    ''' <summary>
    ''' Keeps the source worksheet ID and only repoints SS_ID. Because of this, the children copied
    ''' next still match their worksheet by SS_ID and WS_ID in the target.
    ''' </summary>
    Private Sub TransferSpreadSheetCoWsAssociatedData(aSpreadSheetWorkSheet As RndvSpreadSheetCoWs, aSsId As Decimal)
        Dim lNewSpreadSheetCoWs = GetShallowCopyRndvSpreadSheetCoWs(aSpreadSheetWorkSheet)
        lNewSpreadSheetCoWs.SS_ID = aSsId

        TargetUnitOfWork.SpreadSheetCoWsRepository.Create(lNewSpreadSheetCoWs)
    End Sub

    ''' <summary>
    ''' Columns are selected by the source SS_ID together with the worksheet ID, the same pair each
    ''' child query here uses. WS_ID and the column ID are copied unchanged.
    ''' </summary>
    Private Sub TransferSpreadSheetCoColumnAssociatedData(aSpreadSheetCoWs As RndvSpreadSheetCoWs, aSsId As Decimal)
        Dim lSpreadSheetCoColumnsFromSource =
                SourceUnitOfWork.SpreadSheetCoColumnRepository.Read().Where(Function(x) x.SS_ID = aSpreadSheetCoWs.SS_ID AndAlso x.WS_ID = aSpreadSheetCoWs.ID).ToList()

        For Each lSpreadSheetCoColumn In lSpreadSheetCoColumnsFromSource
            Dim lNewRndvSpreadSheetCoColumn = GetShallowCopyRndvSpreadSheetCoColumn(lSpreadSheetCoColumn)
            lNewRndvSpreadSheetCoColumn.SS_ID = aSsId
            TargetUnitOfWork.SpreadSheetCoColumnRepository.Create(lNewRndvSpreadSheetCoColumn)
        Next
    End Sub

    ''' <summary>
    ''' Same selection as for columns. Only SS_ID is remapped, so row IDs and WS_ID carry over as
    ''' they are.
    ''' </summary>
    Private Sub TransferSpreadSheetCoRowAssociatedData(aSpreadSheetCoWs As RndvSpreadSheetCoWs, aTargetSsId As Decimal)
        Dim lSpreadSheetCoRowsFromSource =
                SourceUnitOfWork.SpreadSheetCoRowRepository.Read().Where(Function(x) x.SS_ID = aSpreadSheetCoWs.SS_ID AndAlso x.WS_ID = aSpreadSheetCoWs.ID).ToList()

        For Each lSpreadSheetCoRow In lSpreadSheetCoRowsFromSource
            Dim lNewRndvSpreadSheetCoRow = GetShallowCopyRndvSpreadSheetCoRow(lSpreadSheetCoRow)
            lNewRndvSpreadSheetCoRow.SS_ID = aTargetSsId
            TargetUnitOfWork.SpreadSheetCoRowRepository.Create(lNewRndvSpreadSheetCoRow)

        Next

    End Sub

    Private Sub TransferSpreadSheetCoCellValidationAssociatedData(aSpreadSheetCoWs As RndvSpreadSheetCoWs, aTargetSsId As Decimal)
        Dim lSpreadSheetCoCellValidationsFromSource =
                SourceUnitOfWork.SpreadSheetCoCellValidationRepository.Read().Where(Function(x) x.SS_ID = aSpreadSheetCoWs.SS_ID AndAlso x.WS_ID = aSpreadSheetCoWs.ID).ToList()

        For Each lSpreadSheetCoCellValidation In lSpreadSheetCoCellValidationsFromSource
            ' Skips Nothing entries in the list before copying. The other helpers have no such
            ' check.
            If lSpreadSheetCoCellValidation Is Nothing Then Continue For
            Dim lNewRndvSpreadSheetCoCellValidation = GetShallowCopyRndvSpreadSheetCoCellValidation(lSpreadSheetCoCellValidation)
            lNewRndvSpreadSheetCoCellValidation.SS_ID = aTargetSsId
            TargetUnitOfWork.SpreadSheetCoCellValidationRepository.Create(lNewRndvSpreadSheetCoCellValidation)
        Next
    End Sub

    ''' <summary>
    ''' Filters with the source id and writes with the target id. Every name row of the source
    ''' spreadsheet is copied with only SS_ID changed.
    ''' </summary>
    Private Sub TransferSpreadSheetCoNameAssociatedData(aSsIdFromSource As Decimal, aSsId As Decimal)
        Dim lSpreadSheetCoNamesFromSource =
                 SourceUnitOfWork.SpreadSheetCoNameRepository.Read().Where(Function(x) x.SS_ID = aSsIdFromSource).ToList()
        For Each lSpreadSheetCoName In lSpreadSheetCoNamesFromSource
            Dim lNewSpreadSheetCoName = GetShallowCopyRndvSpreadSheetCoName(lSpreadSheetCoName)
            lNewSpreadSheetCoName.SS_ID = aSsId
            TargetUnitOfWork.SpreadSheetCoNameRepository.Create(lNewSpreadSheetCoName)
        Next
    End Sub

    ''' <summary>
    ''' Copies SS_ID as well, but the caller always overwrites it with the target id.
    ''' </summary>
    Private Function GetShallowCopyRndvSpreadSheetCoName(aRndvSpreadSheetCoName As RndvSpreadSheetCoName) As RndvSpreadSheetCoName
        Return New RndvSpreadSheetCoName() With
            {
                .SS_ID = aRndvSpreadSheetCoName.SS_ID,
                .NAME = aRndvSpreadSheetCoName.NAME,
                .VALUE = aRndvSpreadSheetCoName.VALUE
            }
    End Function

    ''' <summary>
    ''' Keeps WS_ID and ID, so the row stays tied to the same worksheet ID under the new
    ''' spreadsheet.
    ''' </summary>
    Private Function GetShallowCopyRndvSpreadSheetCoRow(aRndvSpreadSheetCoRow As RndvSpreadSheetCoRow) As RndvSpreadSheetCoRow
        Return New RndvSpreadSheetCoRow() With
            {
                .SS_ID = aRndvSpreadSheetCoRow.SS_ID,
                .WS_ID = aRndvSpreadSheetCoRow.WS_ID,
                .ID = aRndvSpreadSheetCoRow.ID,
                .HEIGHT = aRndvSpreadSheetCoRow.HEIGHT
            }
    End Function

    ''' <summary>
    ''' Keeps WS_ID and ID like the row copy. WIDTH is the only layout value carried over.
    ''' </summary>
    Private Function GetShallowCopyRndvSpreadSheetCoColumn(aRndvSpreadSheetCoColumn As RndvSpreadSheetCoColumn) As RndvSpreadSheetCoColumn
        Return New RndvSpreadSheetCoColumn() With
            {
                .SS_ID = aRndvSpreadSheetCoColumn.SS_ID,
                .WS_ID = aRndvSpreadSheetCoColumn.WS_ID,
                .ID = aRndvSpreadSheetCoColumn.ID,
                .WIDTH = aRndvSpreadSheetCoColumn.WIDTH
            }
    End Function

    ''' <summary>
    ''' Carries the worksheet's view state, including active cell, selection, merged cells, frozen
    ''' panes and grid lines. The caller then replaces SS_ID.
    ''' </summary>
    Private Function GetShallowCopyRndvSpreadSheetCoWs(aRndvSpreadSheetCoWs As RndvSpreadSheetCoWs) As RndvSpreadSheetCoWs
        Return New RndvSpreadSheetCoWs() With
            {
                .SS_ID = aRndvSpreadSheetCoWs.SS_ID,
                .ID = aRndvSpreadSheetCoWs.ID,
                .ACTIVE_CELL = aRndvSpreadSheetCoWs.ACTIVE_CELL,
                .NAME = aRndvSpreadSheetCoWs.NAME,
                .SELECTION = aRndvSpreadSheetCoWs.SELECTION,
                .MERGED_CELLS = aRndvSpreadSheetCoWs.MERGED_CELLS,
                .FROZEN_COLUMNS = aRndvSpreadSheetCoWs.FROZEN_COLUMNS,
                .FROZEN_ROWS = aRndvSpreadSheetCoWs.FROZEN_ROWS,
                .SHOW_GRID_LINES = aRndvSpreadSheetCoWs.SHOW_GRID_LINES
            }
    End Function

    ''' <summary>
    ''' Only the listed properties are carried over, and any other property of the new entity keeps
    ''' its default. ID is copied here and replaced at once by the caller.
    ''' </summary>
    Private Function GetShallowCopyRndvSpreadSheetCo(aRndvSpreadSheetCo As RndvSpreadSheetCo) As RndvSpreadSheetCo
        Return New RndvSpreadSheetCo() With
            {
                .ID = aRndvSpreadSheetCo.ID,
                .ACTIVE_SHEET = aRndvSpreadSheetCo.ACTIVE_SHEET,
                .ROWS = aRndvSpreadSheetCo.ROWS,
                .COLUMNS = aRndvSpreadSheetCo.COLUMNS,
                .COMP_TP = aRndvSpreadSheetCo.COMP_TP,
                .COMP_COL = aRndvSpreadSheetCo.COMP_COL,
                .COMP_ID = aRndvSpreadSheetCo.COMP_ID,
                .HEADER = aRndvSpreadSheetCo.HEADER,
                .TARGET_COL = aRndvSpreadSheetCo.TARGET_COL,
                .DILUTION = aRndvSpreadSheetCo.DILUTION,
                .DILUTION_TP = aRndvSpreadSheetCo.DILUTION_TP
            }
    End Function

    ''' <summary>
    ''' Keeps ROW_ID, WS_ID and ID from the source, so each validation stays bound to the same row
    ''' and worksheet ids once SS_ID is repointed.
    ''' </summary>
    Private Function GetShallowCopyRndvSpreadSheetCoCellValidation(aRndvSpreadSheetCoCellValidation As RndvSpreadSheetCoCellValidation) As RndvSpreadSheetCoCellValidation
        Return New RndvSpreadSheetCoCellValidation() With
        {
            .SS_ID = aRndvSpreadSheetCoCellValidation.SS_ID,
            .WS_ID = aRndvSpreadSheetCoCellValidation.WS_ID,
            .ROW_ID = aRndvSpreadSheetCoCellValidation.ROW_ID,
            .ID = aRndvSpreadSheetCoCellValidation.ID,
            .ALLOW_NULLS = aRndvSpreadSheetCoCellValidation.ALLOW_NULLS,
            .COMPARER_TYPE = aRndvSpreadSheetCoCellValidation.COMPARER_TYPE,
            .DATA_TYPE = aRndvSpreadSheetCoCellValidation.DATA_TYPE,
            .FROM = aRndvSpreadSheetCoCellValidation.FROM,
            .TO = aRndvSpreadSheetCoCellValidation.TO,
            .MESSAGE_TEMPLATE = aRndvSpreadSheetCoCellValidation.MESSAGE_TEMPLATE,
            .TITLE_TEMPLATE = aRndvSpreadSheetCoCellValidation.TITLE_TEMPLATE,
            .SHOW_BUTTON = aRndvSpreadSheetCoCellValidation.SHOW_BUTTON,
            .TYPE = aRndvSpreadSheetCoCellValidation.TYPE
            }
    End Function

End Class

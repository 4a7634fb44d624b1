' Connects the generic spreadsheet base to the operational spreadsheet entities, turning each add,
' remove and lookup hook into work on the matching set of the session's Entity Framework context.
' Merging lists the worksheets of a source and a destination spreadsheet, pairs them by worksheet
' ID and hands each pair to MergeWorkSheet. Removing a worksheet or a row first gathers the cell
' validations that belong to it, from tracked entities or else from the database, and removes them
' before the worksheet or row itself. Info-field and method-cell spreadsheets are built by helper
' objects that are created on first use and share this instance's session.
Imports System.Data.Entity
Imports System.Linq

Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common.Interfaces
Imports RnD.Messages.Client.Helpers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace SpreadSheet
  ''' <summary>
  ''' Only the owner entity, its spreadsheet link and the cell type stay open for subclasses; the
  ''' spreadsheet, worksheet, column, row, validation and name types are all fixed to the
  ''' operational entity classes.
  ''' </summary>
  Public MustInherit Class OperationalSpreadSheetBase(Of TParent As IHasSpreadSheet(Of RnDVSpreadSheetOp, TSsLink),
                                                   TSsLink As ISpreadSheetEntityLink(Of RnDVSpreadSheetOp),
                                                   TWsCell As {New, ISpreadSheetCell(Of RnDVSpreadSheetOpRow)})
    Inherits SpreadSheetBase(Of TParent, TSsLink, RnDVSpreadSheetOp, RnDVSpreadSheetOpWs, RnDVSpreadSheetOpColumn, RnDVSpreadSheetOpRow, TWsCell, RnDVSpreadSheetOpCellValidation, RnDVSpreadSheetOpName)

    Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Created on the first read and then reused, so the helper is built at most once per instance
    ''' and works on the same session as this class.
    ''' </summary>
    Private ReadOnly Property InfoFieldSpreadSheet As InfoFieldSpreadSheet
      Get
        If (mInfoFieldSpreadSheet Is Nothing) Then mInfoFieldSpreadSheet = New InfoFieldSpreadSheet(Session)
        Return mInfoFieldSpreadSheet
      End Get
    End Property

    Private mInfoFieldSpreadSheet As InfoFieldSpreadSheet

    Private ReadOnly Property MethodCellSpreadSheet As MethodCellSpreadSheet
      Get
        If (mMethodCellSpreadSheet Is Nothing) Then mMethodCellSpreadSheet = New MethodCellSpreadSheet(Session)
        Return mMethodCellSpreadSheet
      End Get
    End Property

    Private mMethodCellSpreadSheet As MethodCellSpreadSheet

    ''' <summary>
    ''' Each Add override passes the context to AddFast on the matching entity set; the Remove
    ''' overrides below use RemoveFast in the same way.
    ''' </summary>
    Friend Overrides Sub AddSpreadSheet(aSs As RnDVSpreadSheetOp)
      Session.Context.RndvSpreadSheetOp.AddFast(Session.Context, aSs)
    End Sub

    Friend Overrides Sub AddWorkSheet(aSsWs As RnDVSpreadSheetOpWs)
      Session.Context.RndvSpreadSheetOpWs.AddFast(Session.Context, aSsWs)
    End Sub

    Friend Overrides Sub AddWorkSheetColumn(aWsCol As RnDVSpreadSheetOpColumn)
      Session.Context.RndvSpreadSheetOpColumn.AddFast(Session.Context, aWsCol)
    End Sub

    Friend Overrides Sub AddWorkSheetRow(aWsRow As RnDVSpreadSheetOpRow)
      Session.Context.RndvSpreadSheetOpRow.AddFast(Session.Context, aWsRow)
    End Sub

    Friend Overrides Sub AddCellValidation(aRowCellValidation As RnDVSpreadSheetOpCellValidation)
      Session.Context.RndvSpreadSheetOpCellValidation.AddFast(Session.Context, aRowCellValidation)
    End Sub

    Friend Overrides Sub AddName(aSsName As RnDVSpreadSheetOpName)
      Session.Context.RndvSpreadSheetOpName.AddFast(Session.Context, aSsName)
    End Sub

    ''' <summary>
    ''' Does nothing if either argument is Nothing. The two flags choose where each side's
    ''' worksheets come from: the context's Local collection, which holds tracked entities including
    ''' ones added but not yet saved, or a database query, which does not return such added
    ''' entities. For example, if the source has worksheets 1 and 2 and the destination has only 2,
    ''' MergeWorkSheet is called with (1, Nothing) and (2, destination worksheet 2).
    ''' </summary>
    Friend Sub MergeSpreadSheet(aSource As RnDVSpreadSheetOp, aDestination As TSsLink, aSourceLocal As Boolean, aDestLocal As Boolean)
      Dim vSourceSpreadSheet As RnDVSpreadSheetOp = aSource
      Dim vDestinationSpreadSheet As TSsLink = aDestination

      If (vSourceSpreadSheet IsNot Nothing AndAlso vDestinationSpreadSheet IsNot Nothing) Then
        ' ToList loads the worksheets into memory, so the loop below is not enumerating a live
        ' query while MergeWorkSheet changes the context.
        Dim vExistingSourceWorkSheets As List(Of RnDVSpreadSheetOpWs) = (If(Not (aSourceLocal),
                                                                     Session.Context.RndvSpreadSheetOpWs.Where(Function(x) x.SS_ID.Equals(vSourceSpreadSheet.ID)),
                                                                     Session.Context.RndvSpreadSheetOpWs.Local.Where(Function(x) x.SS_ID.Equals(vSourceSpreadSheet.ID))
                                                                     )
                                                                   ).ToList()

        Dim vExistingDestinationWorkSheets As List(Of RnDVSpreadSheetOpWs) = (If(Not (aDestLocal),
                                                                          Session.Context.RndvSpreadSheetOpWs.Where(Function(x) x.SS_ID.Equals(vDestinationSpreadSheet.ID)),
                                                                          Session.Context.RndvSpreadSheetOpWs.Local.Where(Function(x) x.SS_ID.Equals(vDestinationSpreadSheet.ID))
                                                                          )
                                                                        ).ToList()

        For Each vSourceExistingWorksheet As RnDVSpreadSheetOpWs In vExistingSourceWorkSheets
          ' Worksheets are paired by ID equality, not by position or name.
          Dim vDestExistingWorksheet As RnDVSpreadSheetOpWs = vExistingDestinationWorkSheets.FirstOrDefault(Function(x) x.ID.Equals(vSourceExistingWorksheet.ID))

          MergeWorkSheet(vDestinationSpreadSheet, vSourceExistingWorksheet, vDestExistingWorksheet, aSourceLocal, aDestLocal)
        Next
      End If

    End Sub

    Friend Function GetConfigurationalInfoFieldObject(aParentConfig As RndvIPIE) As SpreadSheetDTO
      Return InfoFieldSpreadSheet.GetSpreadSheet(aParentConfig)
    End Function

    Friend Function GetConfigurationalMethodCellObject(aParentConfig As RndvMtCell) As SpreadSheetDTO
      Return MethodCellSpreadSheet.GetSpreadSheet(aParentConfig)
    End Function

    ''' <summary>
    ''' A missing ID returns Nothing without touching the context.
    ''' </summary>
    Friend Overrides Function GetSpreadSheetEntity(aId As Decimal?) As RnDVSpreadSheetOp
      If Not aId.HasValue Then Return Nothing

      Return Session.Context.RndvSpreadSheetOp.FindFast(Session.Context, aId.Value)
    End Function

    ''' <summary>
    ''' Always queries the database. Columns and the navigation chosen by GetSelector are
    ''' eager-loaded, so the worksheets come back with those children already filled in.
    ''' </summary>
    Friend Overrides Function GetFullWorkSheets(aId As Decimal) As List(Of RnDVSpreadSheetOpWs)
      Return (Session.Context.RndvSpreadSheetOpWs.Where(Function(x) x.SS_ID = aId) _
                            .Include(Function(x) x.RndvSpreadSheetCol).Include(GetSelector())).ToList()
    End Function

    ''' <summary>
    ''' Selects the validations of a single row by the full key of spreadsheet, worksheet and row,
    ''' read from the database only.
    ''' </summary>
    Protected Overrides Function GetValidationEntities(aId As Decimal, aWsId As Decimal, aRowId As Decimal) As List(Of RnDVSpreadSheetOpCellValidation)
      Return Session.Context.RndvSpreadSheetOpCellValidation.Where(Function(x) x.SS_ID = aId AndAlso x.WS_ID = aWsId AndAlso x.ROW_ID = aRowId).ToList()
    End Function

    ''' <summary>
    ''' When aLocal is True, only tracked entities are searched, including unsaved ones. When it is
    ''' False, the store is queried, and entities that were added but not yet saved are not seen.
    ''' </summary>
    Protected Overrides Function GetColumns(aId As Decimal, aLocal As Boolean) As List(Of RnDVSpreadSheetOpColumn)
      Return (If(Not (aLocal), Session.Context.RndvSpreadSheetOpColumn.Where(Function(x) x.SS_ID.Equals(aId)),
                              Session.Context.RndvSpreadSheetOpColumn.Local.Where(Function(x) x.SS_ID.Equals(aId))
                 )).ToList()
    End Function

    Protected Overrides Function GetRows(aId As Decimal, aLocal As Boolean) As List(Of RnDVSpreadSheetOpRow)
      Return (If(Not (aLocal), Session.Context.RndvSpreadSheetOpRow.Where(Function(x) x.SS_ID.Equals(aId)),
                              Session.Context.RndvSpreadSheetOpRow.Local.Where(Function(x) x.SS_ID.Equals(aId))
                 )).ToList()
    End Function

    ''' <summary>
    ''' Tracked validations are tried first, and the database is queried only when none are tracked.
    ''' For example, if two validations for this worksheet are already tracked, those two are
    ''' removed and no query runs.
    ''' </summary>
    Friend Overrides Sub RemoveWorkSheetEntity(aWorkSheet As RnDVSpreadSheetOpWs)
      ' Get validations before(!) removing worksheet
      Dim vExistingValidations As List(Of RnDVSpreadSheetOpCellValidation) = Session.Context.RndvSpreadSheetOpCellValidation.Local.Where(Function(x) x.SS_ID = aWorkSheet.SS_ID AndAlso x.WS_ID = aWorkSheet.ID).ToList()
      Dim vExistLocalVal As Integer = vExistingValidations.Count

      If (vExistLocalVal.Equals(0)) Then
        vExistingValidations = Session.Context.RndvSpreadSheetOpCellValidation.Where(Function(x) x.SS_ID = aWorkSheet.SS_ID AndAlso x.WS_ID = aWorkSheet.ID).ToList
      End If

      ' Dependent validations are marked for removal before the worksheet itself, and the lookups
      ' above read aWorkSheet's keys while it is still tracked.
      RemoveCellValidations(vExistingValidations)
      Session.Context.RndvSpreadSheetOpWs.RemoveFast(Session.Context, aWorkSheet)
    End Sub

    Friend Overrides Sub RemoveWorkSheetColumn(aWsCol As RnDVSpreadSheetOpColumn)
      Session.Context.RndvSpreadSheetOpColumn.RemoveFast(Session.Context, aWsCol)
    End Sub

    ''' <summary>
    ''' Uses the same local-first lookup as RemoveWorkSheetEntity, but matches validations on
    ''' spreadsheet, worksheet and row ID, so only the cells of this row are affected.
    ''' </summary>
    Friend Overrides Sub RemoveWorkSheetRow(aWsRow As RnDVSpreadSheetOpRow)
      ' Get validations before(!) removing worksheet row
      Dim vExistingValidations As List(Of RnDVSpreadSheetOpCellValidation) = Session.Context.RndvSpreadSheetOpCellValidation.Local.Where(Function(x) x.SS_ID = aWsRow.SS_ID AndAlso x.WS_ID = aWsRow.WS_ID AndAlso x.ROW_ID = aWsRow.ID).ToList()
      Dim vExistLocalVal As Integer = vExistingValidations.Count

      If (vExistLocalVal.Equals(0)) Then
        vExistingValidations = Session.Context.RndvSpreadSheetOpCellValidation.Where(Function(x) x.SS_ID = aWsRow.SS_ID AndAlso x.WS_ID = aWsRow.WS_ID AndAlso x.ROW_ID = aWsRow.ID).ToList()
      End If

      RemoveCellValidations(vExistingValidations)
      Session.Context.RndvSpreadSheetOpRow.RemoveFast(Session.Context, aWsRow)
    End Sub

    Friend Overrides Sub RemoveCellValidation(aCellValid As RnDVSpreadSheetOpCellValidation)
      Session.Context.RndvSpreadSheetOpCellValidation.RemoveFast(Session.Context, aCellValid)
    End Sub

    ''' <summary>
    ''' An empty list is skipped, so RemoveRange is called only when there is something to remove.
    ''' </summary>
    Private Sub RemoveCellValidations(aValidations As List(Of RnDVSpreadSheetOpCellValidation))
      If (aValidations.Count > 0) Then
        Session.Context.RndvSpreadSheetOpCellValidation.RemoveRange(aValidations)
      End If
    End Sub

    Friend Overrides Sub RemoveName(aSsName As RnDVSpreadSheetOpName)
      Session.Context.RndvSpreadSheetOpName.RemoveFast(Session.Context, aSsName)
    End Sub

  End Class
End Namespace

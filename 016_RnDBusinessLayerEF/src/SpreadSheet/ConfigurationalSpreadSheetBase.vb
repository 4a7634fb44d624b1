' Binds the generic spreadsheet base to the RndvSpreadSheetCo family of entity sets by supplying
' the add, find, query and remove overrides the base class calls. Every operation goes through the
' shared Session.Context, so they all share one change tracker. Adds and removes go through the
' AddFast and RemoveFast extension methods, and nothing here saves changes. Removing a worksheet
' or row first removes the cell validations tied to it, looking among tracked entities before
' querying the database.
Imports System.Data.Entity
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Interfaces
Namespace SpreadSheet
    ''' <summary>
    ''' Only the parent, link and cell types stay open; the other type arguments of the base are
    ''' fixed to the Co entity types, so a subclass chooses which parent owns the spreadsheet and
    ''' which cell type wraps a row.
    ''' </summary>
    Public MustInherit Class ConfigurationalSpreadSheetBase(Of TParent As IHasSpreadSheet(Of RndvSpreadSheetCo, TSsLink), TSsLink As ISpreadSheetEntityLink(Of RndvSpreadSheetCo), TWsCell As {New, ISpreadSheetCell(Of RndvSpreadSheetCoRow)})
        Inherits SpreadSheetBase(Of TParent,
                                 TSsLink,
                                 RndvSpreadSheetCo,
                                 RndvSpreadSheetCoWs,
                                 RndvSpreadSheetCoColumn,
                                 RndvSpreadSheetCoRow,
                                 TWsCell,
                                 RndvSpreadSheetCoCellValidation,
                                 RndvSpreadSheetCoName)
        Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
        Friend Overrides Sub AddSpreadSheet(ByVal aSs As RndvSpreadSheetCo)
            Session.Context.RndvSpreadSheetCo.AddFast(Session.Context, aSs)
        End Sub
        Friend Overrides Sub AddWorkSheet(ByVal aSsWs As RndvSpreadSheetCoWs)
            Session.Context.RndvSpreadSheetCoWs.AddFast(Session.Context, aSsWs)
        End Sub
        Friend Overrides Sub AddWorkSheetColumn(ByVal aWsCol As RndvSpreadSheetCoColumn)
            Session.Context.RndvSpreadSheetCoColumn.AddFast(Session.Context, aWsCol)
        End Sub
        Friend Overrides Sub AddWorkSheetRow(ByVal aWsRow As RndvSpreadSheetCoRow)
            Session.Context.RndvSpreadSheetCoRow.AddFast(Session.Context, aWsRow)
        End Sub
        Friend Overrides Sub AddCellValidation(ByVal aRowCellValidation As RndvSpreadSheetCoCellValidation)
            Session.Context.RndvSpreadSheetCoCellValidation.AddFast(Session.Context, aRowCellValidation)
        End Sub
        Friend Overrides Sub AddName(ByVal aSsName As RndvSpreadSheetCoName)
            Session.Context.RndvSpreadSheetCoName.AddFast(Session.Context, aSsName)
        End Sub
        ''' <summary>
        ''' A missing id returns Nothing without touching the context, so a parent with no
        ''' spreadsheet id yields no spreadsheet rather than a lookup.
        ''' </summary>
        Friend Overrides Function GetSpreadSheetEntity(ByVal aId As Decimal?) As RndvSpreadSheetCo
            If Not aId.HasValue Then
                Return Nothing
            End If
            Return Session.Context.RndvSpreadSheetCo.FindFast(Session.Context, aId.Value)
        End Function

        Friend Overrides Function GetFullWorkSheets(ByVal aId As Decimal) As List(Of RndvSpreadSheetCoWs)
            ' Loads every worksheet of spreadsheet aId in one query, with its columns and whatever
            ' navigation GetSelector returns eagerly included; ToList runs it at once.
            Return (From x In Session.Context.RndvSpreadSheetCoWs
                    Where x.SS_ID = aId
                    Select x).Include(Function(x) x.RndvSpreadSheetCol).Include(GetSelector()).ToList()
        End Function
        Protected Overrides Function GetValidationEntities(ByVal aId As Decimal, ByVal aWsId As Decimal, ByVal aRowId As Decimal) As List(Of RndvSpreadSheetCoCellValidation)
            ' Filters on all three keys, so the same row id in another worksheet or spreadsheet is
            ' excluded; this always queries the database, never the local cache.
            Return (From x In Session.Context.RndvSpreadSheetCoCellValidation
                    Where x.SS_ID = aId AndAlso x.WS_ID = aWsId AndAlso x.ROW_ID = aRowId
                    Select x).ToList()
        End Function
        Protected Overrides Function GetColumns(ByVal aId As Decimal, ByVal aLocal As Boolean) As List(Of RndvSpreadSheetCoColumn)
            Dim lList As IEnumerable(Of RndvSpreadSheetCoColumn)
            ' With aLocal false the database is queried and entities added but not yet saved are
            ' missed; with aLocal true only entities already tracked by the context are filtered,
            ' including unsaved additions but not rows never loaded.
            If Not aLocal Then
                lList = From x In Session.Context.RndvSpreadSheetCoColumn
                        Where x.SS_ID.Equals(aId)
                        Select x
            Else
                lList = From x In Session.Context.RndvSpreadSheetCoColumn.Local
                        Where x.SS_ID.Equals(aId)
                        Select x
            End If
            Return lList.ToList()
        End Function
        Protected Overrides Function GetRows(ByVal aId As Decimal, ByVal aLocal As Boolean) As List(Of RndvSpreadSheetCoRow)
            Dim lList As IEnumerable(Of RndvSpreadSheetCoRow)
            ' Same choice between database and tracked entities as in GetColumns.
            If Not aLocal Then
                lList = From x In Session.Context.RndvSpreadSheetCoRow
                        Where x.SS_ID.Equals(aId)
                        Select x
            Else
                lList = From x In Session.Context.RndvSpreadSheetCoRow.Local
                        Where x.SS_ID.Equals(aId)
                        Select x
            End If
            Return lList.ToList()
        End Function
        Friend Overrides Sub RemoveWorkSheetEntity(ByVal aWorkSheet As RndvSpreadSheetCoWs)
            ' Looks first among tracked validations, so ones added in this session but not yet
            ' saved are found; a worksheet with 3 tracked validations removes those 3 without a
            ' database query.
            Dim lList As List(Of RndvSpreadSheetCoCellValidation) = (From x In Session.Context.RndvSpreadSheetCoCellValidation.Local Where x.SS_ID = aWorkSheet.SS_ID AndAlso x.WS_ID = aWorkSheet.ID).ToList()
            Dim lCount As Integer = lList.Count()
            ' The database is queried only when nothing matching is tracked; if some matches are
            ' tracked, only those are removed here.
            If lCount.Equals(0) Then
                lList = (From x In Session.Context.RndvSpreadSheetCoCellValidation Where x.SS_ID = aWorkSheet.SS_ID AndAlso x.WS_ID = aWorkSheet.ID).ToList()
            End If
            ' The validations are marked for removal before the worksheet itself, in the same
            ' context.
            RemoveCellValidations(lList)
            Session.Context.RndvSpreadSheetCoWs.RemoveFast(Session.Context, aWorkSheet)
        End Sub
        Friend Overrides Sub RemoveWorkSheetColumn(ByVal aWsCol As RndvSpreadSheetCoColumn)
            Session.Context.RndvSpreadSheetCoColumn.RemoveFast(Session.Context, aWsCol)
        End Sub
        Friend Overrides Sub RemoveWorkSheetRow(ByVal aWsRow As RndvSpreadSheetCoRow)
            ' Same tracked-then-database lookup as for a worksheet, narrowed by row id as well as
            ' spreadsheet and worksheet id.
            Dim lList As List(Of RndvSpreadSheetCoCellValidation) = (From x In Session.Context.RndvSpreadSheetCoCellValidation.Local Where x.SS_ID = aWsRow.SS_ID AndAlso x.WS_ID = aWsRow.WS_ID AndAlso x.ROW_ID = aWsRow.ID).ToList()
            Dim lCount As Integer = lList.Count()
            If lCount.Equals(0) Then
                lList = (From x In Session.Context.RndvSpreadSheetCoCellValidation Where x.SS_ID = aWsRow.SS_ID AndAlso x.WS_ID = aWsRow.WS_ID AndAlso x.ROW_ID = aWsRow.ID).ToList()
            End If
            RemoveCellValidations(lList)
            Session.Context.RndvSpreadSheetCoRow.RemoveFast(Session.Context, aWsRow)
        End Sub
        Friend Overrides Sub RemoveCellValidation(ByVal aCellValid As RndvSpreadSheetCoCellValidation)
            Session.Context.RndvSpreadSheetCoCellValidation.RemoveFast(Session.Context, aCellValid)
        End Sub
        Private Sub RemoveCellValidations(ByVal aValidations As List(Of RndvSpreadSheetCoCellValidation))
            ' An empty list skips the RemoveRange call, which happens whenever neither lookup
            ' found any validations.
            If aValidations.Count > 0 Then
                Session.Context.RndvSpreadSheetCoCellValidation.RemoveRange(aValidations)
            End If
        End Sub

        Friend Overrides Sub RemoveName(ByVal aSsName As RndvSpreadSheetCoName)
            Session.Context.RndvSpreadSheetCoName.RemoveFast(Session.Context, aSsName)
        End Sub
    End Class
End Namespace

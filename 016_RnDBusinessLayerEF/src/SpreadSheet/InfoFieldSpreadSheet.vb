' Adapts the configurational spreadsheet base to spreadsheets attached to info profile info
' fields, whose parent link is keyed by IP, VERSION, IE and SEQ. The class gives the base the
' entity-specific pieces it needs: a selector from worksheet rows to cells, cell naming, and the
' adding and removing of links, cells and rows through Session.Context. AddOrUpdate turns a DTO
' into a parent link and passes it to AddOrUpdateInternal. OnCreateNewVersionOrCopy clears
' spreadsheet IDs so that copies are saved as new spreadsheets. Lookups check both the database
' query and the context's Local tracked entities, since items may not be saved yet.
imports RnD.BusinessLayer.Interfaces.Model
imports RnD.Model.EF
imports RnD.BusinessLayer.EF.Interfaces
imports RnD.BusinessLayer.Interfaces.SpreadSheet
imports RnD.Common.Enums
Imports System.Linq.Expressions
imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces.Session
imports RnD.Model.EF.Enums
Imports PostSharp.Patterns.Diagnostics

Namespace SpreadSheet
Public Class InfoFieldSpreadSheet
    Inherits ConfigurationalSpreadSheetBase(Of RndvIpIe, RndvIpIeSpreadSheet, RndvIpIeSpreadSheetCell)

    Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Selector to get the existing cells
    ''' </summary>
    Private Shared mSelector As   _
            Expression(Of Func(Of RndvSpreadSheetCoWs, IEnumerable(Of ICollection(Of RndvIpIeSpreadSheetCell))))   _
    = Function(x) x.RndvSpreadSheetRow.Select(Function(y) y.RndvIpIeSpreadSheetCell)

    ''' <summary>
    ''' Returns the shared expression so the base can project each worksheet's rows onto their info
    ''' field cell collections.
    ''' </summary>
    Protected Overrides Function GetSelector() As Expression(Of Func(Of RndvSpreadSheetCoWs, IEnumerable(Of ICollection(Of RndvIpIeSpreadSheetCell))))
        Return mSelector
    End Function

    Protected Overrides Function GetCellName(ByVal aCell As RndvIpIeSpreadSheetCell) As String

        Dim lRnD = Session.Context
        ' The stored link is tried first; if it is absent, the unsaved Local entities are searched
        ' instead.
        Dim lParentLink = lRnD.RndvIpIeSpreadSheet.FirstOrDefault(Function(x) x.IP = aCell.IP AndAlso x.VERSION = aCell.VERSION AndAlso x.ID = aCell.SS_ID)

        ' The info field is only queried from the store when the link was found there; otherwise
        ' it is resolved from Local below.
        Dim lParent As RndvIpIe = If(lParentLink Is Nothing, Nothing, lRnD.RndvIpIe.FirstOrDefault(Function(x) x.IP = lParentLink.IP AndAlso x.VERSION = lParentLink.VERSION AndAlso x.IE = lParentLink.IE AndAlso x.SEQ = lParentLink.SEQ))

        If lParentLink Is Nothing Then
            lParentLink = lRnD.RndvIpIeSpreadSheet.Local.FirstOrDefault(Function(x) x.IP = aCell.IP AndAlso x.VERSION = aCell.VERSION AndAlso x.ID = aCell.SS_ID)
            If lParentLink IsNot Nothing Then lParent = lRnD.RndvIpIe.Local.FirstOrDefault(Function(x) x.IP = lParentLink.IP AndAlso x.VERSION = lParentLink.VERSION AndAlso x.IE = lParentLink.IE AndAlso x.SEQ = lParentLink.SEQ)
        End If

        ' A cell whose link or info field cannot be found in either place gets an empty name
        ' rather than an exception.
        If lParent Is Nothing Then Return String.Empty

        Return lParent.DSP_TITLE

    End Function

    Friend Sub AddOrUpdate(ByVal aParent As RnD.BusinessLayer.Interfaces.Model.InfoProfileInfoFieldDefinitionFullDTO, ByVal aParentId As Decimal, ByVal aParentVersion As Decimal)

        ' GetValueOrDefault turns a missing spreadsheet ID into 0, while IE.Value and
        ' Sequence.Value throw if those DTO values are empty.
        If aParent.SpreadSheet Is Nothing Then Return

        Dim l = New RndvIpIeSpreadSheet With {
                        .ID = aParent.SpreadSheet.ID.GetValueOrDefault(),
                        .IP = aParentId,
                        .VERSION = aParentVersion,
                        .IE = aParent.IE.Value,
                        .SEQ = aParent.Sequence.Value
                }

        AddOrUpdateInternal(aParent.SpreadSheet, l, Nothing)

    End Sub

    ''' <summary>
    ''' Only IP and VERSION are copied from the link; IE and SEQ are not stored on the cell.
    ''' </summary>
    Friend Overrides Sub SetParentLinkKeys(ByVal lRowCell As RndvIpIeSpreadSheetCell, ByVal aParentLink As RndvIpIeSpreadSheet)

        lRowCell.IP = aParentLink.IP
        lRowCell.VERSION = aParentLink.VERSION

    End Sub

    Friend Sub OnCreateNewVersionOrCopy(ByVal aInfoFields As List(Of RnD.BusinessLayer.Interfaces.Model.InfoProfileInfoFieldDefinitionFullDTO))

        For Each lInfoField In aInfoFields
            If lInfoField.DisplayType = DisplayType.SpreadSheet Then
                ' A spreadsheet field without a loaded sheet gets it from the stored info field;
                ' clearing the ID afterwards makes the save treat it as a new sheet.
                If (lInfoField.SpreadSheet Is Nothing) Then lInfoField.SpreadSheet = GetSpreadSheet(Session.Context.RndvIpIe.FindFast(Session.Context, lInfoField.IP.Value, lInfoField.Version.Value, lInfoField.IE.Value, lInfoField.Sequence.Value))
                lInfoField.SpreadSheet.ID = Nothing
            End If
        Next

    End Sub

    Friend Overrides Sub AddSpreadSheetLinkUnique(ByVal aParentLink As RndvIpIeSpreadSheet)

        ' SingleOrDefault throws if more than one link shares the same key; removing the match
        ' before adding keeps one link per info field.
        Dim lExistingParentLink = Session.Context.RndvIpIeSpreadSheet.SingleOrDefault(Function(x) x.IP = aParentLink.IP AndAlso x.VERSION = aParentLink.VERSION AndAlso x.IE = aParentLink.IE AndAlso x.SEQ = aParentLink.SEQ)
        Remove(lExistingParentLink)

        Session.Context.RndvIpIeSpreadSheet.AddFast(Session.Context, aParentLink)

    End Sub

    Friend Overrides Sub AddWorkSheetCell(ByVal aRowCell As RndvIpIeSpreadSheetCell, ByVal aWsRow As RndvSpreadSheetCoRow, Optional ByVal aLogHistory As Boolean = True)

        ' When history is logged, the cell returned by AddHistory replaces the given one.
        aRowCell = If(aLogHistory, MyBase.AddHistory(aRowCell), aRowCell)

        ' Without a row, the cell is added straight to the context; otherwise it is attached to
        ' the row's collection.
        If aWsRow Is Nothing Then
            Session.Context.RndvIpIeSpreadSheetCell.AddFast(Session.Context, aRowCell)
        Else
            aWsRow.RndvIpIeSpreadSheetCell.Add(aRowCell)
        End If

    End Sub

    Friend Overrides Function GetSpreadSheetCells(ByVal aParent As RndvSpreadSheetCoRow) As List(Of RndvIpIeSpreadSheetCell)
        Return aParent.RndvIpIeSpreadSheetCell.ToList()
    End Function

    Friend Overrides Sub RemoveWorkSheetRowOrCells(ByVal aWsRow As RndvSpreadSheetCoRow, ByVal aWsCells As List(Of SheetCellValidationPair(Of RndvIpIeSpreadSheetCell, RndvSpreadSheetCoCellValidation)), ByVal aShouldDeleteRow As Boolean)

        ' The whole row is removed only when this is requested, the row has no explicit height,
        ' and the tracked cells in the row number no more than those being removed. For example,
        ' with 3 local cells, removing 3 drops the row, while removing 2 deletes just those cells.
        If aShouldDeleteRow AndAlso
          (aWsRow.HEIGHT Is Nothing AndAlso Session.Context.RndvIpIeSpreadSheetCell.Local.AsEnumerable().Count(Function(x) x.SS_ID = aWsRow.SS_ID AndAlso x.WS_ID = aWsRow.WS_ID AndAlso x.ROW_ID = aWsRow.ID) <= aWsCells.Count) Then

            RemoveWorkSheetRow(aWsRow)

        Else

            For Each lCell In aWsCells

                ' Each cell's validation is removed before the cell itself.
                If lCell.Validation IsNot Nothing Then RemoveCellValidation(lCell.Validation)

                Session.Context.RndvIpIeSpreadSheetCell.RemoveFast(Session.Context, lCell.Cell)

            Next

        End If

    End Sub

End Class
End Namespace

' Manages spreadsheets attached to sample info fields on top of a generic operational spreadsheet
' base, supplying the link entity, cell entity and key copying that the base works with. A link
' row keyed by SC, IC, ICNODE, II and IINODE ties a sheet to its info field. Create and
' AddOrUpdate build that link from an entity or a DTO and pass it with the sheet to
' AddOrUpdateInternal. Cells receive the same keys through SetParentLinkKeys, and each cell's name
' is read from the info field's display title. SetCell and SetCells hand the info field's sheet to
' the base's cell setters.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods


Namespace Sample
	Public Class SampleSpreadSheetInfoField
		Inherits OperationalSpreadSheetBase(Of RndvScIi, RndvScIiSpreadSheet, RndvScIiSpreadSheetCell)
		Implements ISampleSpreadSheetInfoField

		Shared Sub New()
			' The selector is built once for the type and maps a worksheet to the cell collections
			' of each of its rows; GetSelector returns this shared expression.
			mSelector = Function(x) x.RndvSpreadSheetRow.Select(Function(y) y.RndvScIiSpreadSheetCell)
		End Sub

		Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		Protected Overrides Function GetSelector() As Expression(Of Func(Of RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of RndvScIiSpreadSheetCell))))
			Return mSelector
		End Function

		'READONLY Name based for InfoFields
		Protected Overrides Function GetCellName(aCell As RndvScIiSpreadSheetCell) As String
			' The database query is tried first. Entities that are added but not yet saved are not
			' returned by a query, so the tracked Local set is searched only when no link is found
			' there.
			Dim lInfoFieldLink As RndvScIiSpreadSheet = Session.Context.RndvScIiSpreadSheet.FirstOrDefault(Function(x) x.SC = aCell.SC AndAlso x.IC = aCell.IC AndAlso x.II = aCell.II AndAlso x.IINODE = aCell.IINODE AndAlso x.ID = aCell.SS_ID)
			' If the link is found in the database, the info field data is looked up only in the
			' database, and a miss there yields an empty name.
			Dim lInfoFieldData As RndvScIi = If(lInfoFieldLink Is Nothing, Nothing, Session.Context.RndvScIi.FirstOrDefault(Function(x) x.SC = lInfoFieldLink.SC AndAlso x.IC = lInfoFieldLink.IC AndAlso x.ICNODE = lInfoFieldLink.ICNODE AndAlso x.II = lInfoFieldLink.II AndAlso x.IINODE = lInfoFieldLink.IINODE))
			If lInfoFieldLink Is Nothing Then
				lInfoFieldLink = Session.Context.RndvScIiSpreadSheet.Local.FirstOrDefault(Function(x) x.SC = aCell.SC AndAlso x.IC = aCell.IC AndAlso x.II = aCell.II AndAlso x.IINODE = aCell.IINODE AndAlso x.ID = aCell.SS_ID)
				If lInfoFieldLink IsNot Nothing Then
					lInfoFieldData = Session.Context.RndvScIi.Local.FirstOrDefault(Function(x) x.SC = lInfoFieldLink.SC AndAlso x.IC = lInfoFieldLink.IC AndAlso x.ICNODE = lInfoFieldLink.ICNODE AndAlso x.II = lInfoFieldLink.II AndAlso x.IINODE = lInfoFieldLink.IINODE)
				End If
			End If
			' An empty string is returned when either the link or the info field data cannot be
			' found.
			If lInfoFieldData Is Nothing Then
				Return String.Empty
			End If
			Return lInfoFieldData.DSP_TITLE
		End Function

		Friend Sub Create(aSpreadSheet As SpreadSheetDTO, aParent As RndvScIi)
			If aSpreadSheet Is Nothing Then Exit Sub

			' The ID is cleared, so the link passed on carries no sheet ID. AddOrUpdate instead
			' copies the existing ID into the link.
			aSpreadSheet.ID = Nothing
			Dim lLink = New RndvScIiSpreadSheet() With {.SC = aParent.SC, .IC = aParent.IC, .ICNODE = aParent.ICNODE, .II = aParent.II, .IINODE = aParent.IINODE}
			AddOrUpdateInternal(aSpreadSheet, lLink, Nothing)
		End Sub

		Friend Sub AddOrUpdate(aSpreadSheet As SpreadSheetDTO, aParent As InfoFieldDTO)
			If aSpreadSheet Is Nothing Then Exit Sub

			' Each key is read with Value, so an info field lacking any of these keys throws. A
			' sheet without an ID gives a link ID of 0.
			Dim lLink = New RndvScIiSpreadSheet() With {.ID = aSpreadSheet.ID.GetValueOrDefault(), .SC = aParent.ParentId.Value, .IC = aParent.InfoCard.Value, .ICNODE = aParent.InfoCardNodeNumber.Value, .II = aParent.ID.Value, .IINODE = aParent.InfoFieldNodeNumber.Value}
			AddOrUpdateInternal(aSpreadSheet, lLink, Nothing)
		End Sub

		Friend Overrides Sub SetParentLinkKeys(lRowCell As RndvScIiSpreadSheetCell, aParentLink As RndvScIiSpreadSheet)
			lRowCell.SC = aParentLink.SC
			lRowCell.IC = aParentLink.IC
			lRowCell.ICNODE = aParentLink.ICNODE
			lRowCell.II = aParentLink.II
			lRowCell.IINODE = aParentLink.IINODE
		End Sub

		Public Sub SetCell(aInfoField As InfoFieldDTO, aCellId As String, aCell As SheetCellDTO) Implements ISampleSpreadSheetInfoField.SetCell
			SetCellInternal(aInfoField.SpreadSheet, aCellId, aCell)
		End Sub

		Public Sub SetCells(aInfoField As InfoFieldDTO, aCellRangeId As String, aCells As List(Of List(Of SheetCellDTO))) Implements ISampleSpreadSheetInfoField.SetCells
			SetCellsInternal(aInfoField.SpreadSheet, aCellRangeId, aCells)
		End Sub

#Region "Workaround for multiple values for validation on workspace sample"
		Friend Overrides Sub AddSpreadSheetLinkUnique(aParentLink As RndvScIiSpreadSheet)
			' SingleOrDefault expects at most one existing link for these five keys. The previous
			' link is removed before the new one is added.
			Dim lPrevParentLink = Session.Context.RndvScIiSpreadSheet.SingleOrDefault(Function(x) x.SC = aParentLink.SC AndAlso x.IC = aParentLink.IC AndAlso x.ICNODE = aParentLink.ICNODE AndAlso x.II = aParentLink.II AndAlso x.IINODE = aParentLink.IINODE)
			Remove(lPrevParentLink)
			Session.Context.RndvScIiSpreadSheet.AddFast(Session.Context, aParentLink)
		End Sub
#End Region

		Friend Overrides Sub AddWorkSheetCell(aRowCell As RndvScIiSpreadSheetCell, aWsRow As RndvSpreadSheetOpRow, Optional aLogHistory As Boolean = True)
			'link row to cell (We are not adding row, it is tracked when creating relation)
			aRowCell = If(aLogHistory, AddHistory(aRowCell), aRowCell)
			If aWsRow IsNot Nothing Then
				aWsRow.RndvScIiSpreadSheetCell.Add(aRowCell)
			Else
				Session.Context.RndvScIiSpreadSheetCell.AddFast(Session.Context, aRowCell)
			End If
		End Sub

		Friend Overrides Function GetSpreadSheetCells(aParent As RndvSpreadSheetOpRow) As List(Of RndvScIiSpreadSheetCell)
			Return aParent.RndvScIiSpreadSheetCell.ToList
		End Function

		Friend Overrides Sub RemoveWorkSheetRowOrCells(aWsRow As RndvSpreadSheetOpRow, aWsCells As List(Of SheetCellValidationPair(Of RndvScIiSpreadSheetCell, RndvSpreadSheetOpCellValidation)), aShouldDeleteRow As Boolean)
			' The whole row is removed only when deletion is requested, the row has no HEIGHT, and
			' its locally tracked cells number no more than those being removed. For example, 3
			' tracked cells with 3 to remove drops the row, while 4 tracked cells with 3 to remove
			' drops only those 3.
			If aShouldDeleteRow AndAlso aWsRow.HEIGHT Is Nothing AndAlso Session.Context.RndvScIiSpreadSheetCell.Local.AsEnumerable().Count(Function(x) x.SS_ID = aWsRow.SS_ID AndAlso x.WS_ID = aWsRow.WS_ID AndAlso x.ROW_ID = aWsRow.ID) <= aWsCells.Count Then
				RemoveWorkSheetRow(aWsRow)
			Else
				For Each lWsCell In aWsCells
					' A cell's validation is removed before the cell itself.
					If lWsCell.Validation IsNot Nothing Then
						RemoveCellValidation(lWsCell.Validation)
					End If
					Session.Context.RndvScIiSpreadSheetCell.RemoveFast(Session.Context, lWsCell.Cell)
				Next
			End If
		End Sub

		Private Shared ReadOnly mSelector As Expression(Of Func(Of RndvSpreadSheetOpWs, IEnumerable(Of ICollection(Of RndvScIiSpreadSheetCell))))
	End Class

End Namespace

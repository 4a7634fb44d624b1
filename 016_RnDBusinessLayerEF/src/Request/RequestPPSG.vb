' Manages the parameter grid (PPSG) data attached to an info field of a request: it reads rows and
' their cells into DTOs, creates or updates rows and cells from specs, deletes rows, and copies a
' whole grid from one request to another. Reading goes row by row, gathering each row's cells and
' turning them into plain property values, fixed attributes and dynamic attributes. Writes go
' through CreateOrUpdatePpsgRow, which first resolves the row and then walks the layout columns,
' creating, updating or removing one cell per column. Most lookups check the context's Local cache
' before the database, so entities added earlier in the same session are found. Changes are only
' added to or removed from Session.Context and reported to a history setter; nothing here calls
' SaveChanges.
Imports System.Data.Entity.Infrastructure
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Unit
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.ExtensionMethods
Imports System.Globalization

Namespace Request
	''' <summary>
	''' Supplies the request-specific info field, layout, attribute, row and row stub types to the
	''' generic PPSG base logic.
	''' </summary>
	Public Class RequestPPSG
		Inherits PPSGInfoFieldBase(Of RndvRqIi, RndvRqIiLy, RndvRqIiPpsgAu, RndvRqIiPpsgRow, RqPpsgRowStub)

		Public Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

#Region " Properties "

		''' <summary>
		''' Created on first use and reused for the life of this instance; it maps between row
		''' entities, stubs, DTOs, cells and their copies for another request.
		''' </summary>
		Private ReadOnly Property ParameterSpecSetAssembler As ParameterSpecSetAssembler
			Get
				If mPPSGRqAssembler Is Nothing Then
					mPPSGRqAssembler = New ParameterSpecSetAssembler()
				End If
				Return mPPSGRqAssembler
			End Get
		End Property

		Private mPPSGRqAssembler As ParameterSpecSetAssembler = Nothing

		Private mAttributeTranslatorPPSG As AttributeTranslatorPPSG

		Private Property _mInfoFieldFormulas As RequestInfoFieldFormulas = Nothing

		''' <summary>
		''' Created on first use with the current session; in this class it is only used to copy
		''' calculation formulas to another request.
		''' </summary>
		Private ReadOnly Property InfoFieldFormulas As RequestInfoFieldFormulas
			Get
				If _mInfoFieldFormulas Is Nothing Then
					_mInfoFieldFormulas = New RequestInfoFieldFormulas(Session)
				End If
				Return _mInfoFieldFormulas
			End Get
		End Property

		Private Property _mUnitPropertyHandler As UnitPropertyHandler = Nothing

		''' <summary>
		''' Created on first use with the session; GetAll uses it to translate stored units for
		''' display, AddOrUpdatePpsgRow to turn a DTO unit back into the main property.
		''' </summary>
		Private ReadOnly Property UnitPropertyHandler As UnitPropertyHandler
			Get
				If _mUnitPropertyHandler Is Nothing Then
					_mUnitPropertyHandler = New UnitPropertyHandler(Session)
				End If
				Return _mUnitPropertyHandler
			End Get
		End Property

		''' <summary>
		''' Created on first use for request cells (PPSGCellType.Request); it supplies formats,
		''' localization delegates and value-list refreshes for attribute cells.
		''' </summary>
		Private ReadOnly Property AttributeTranslatorPPSG As AttributeTranslatorPPSG
			Get
				If mAttributeTranslatorPPSG Is Nothing Then
					mAttributeTranslatorPPSG = New AttributeTranslatorPPSG(Session, PPSGCellType.Request)
				End If
				Return mAttributeTranslatorPPSG
			End Get
		End Property

#End Region

#Region " Base overrides "

		''' <summary>
		''' Builds one full DTO per stored grid row of the given request info field, filling plain
		''' properties from cells, one fixed attribute per possible attribute and the dynamic
		''' attributes.
		''' </summary>
		Public Function GetAll(aPpsgGrid As PPSGGridFullDTO, aRequest As Decimal, Optional aDownloadValueList As Boolean = True) As IQueryable(Of ParameterPPSGFullDTO)
			Dim lSpecSets As New List(Of ParameterPPSGFullDTO)
			' Rows are keyed by request, info card node and info field node; each row's PR_SEQ
			' then selects its own cells.
			Dim lRqSpecSets = (From x In Session.Context.RndvRqIiPpsgRow Where x.RQ = aRequest AndAlso x.ICNODE = aPpsgGrid.InfoCardNodeNumber AndAlso x.IINODE = aPpsgGrid.InfoFieldNodeNumber).ToList()
			' Fetched once and reused for every row, so each row's fixed attributes come out in
			' the order of this list.
			Dim lAttributes As List(Of RndvRqIiPpsgAu) = GetPossibleAttributesOfPPSG(aRequest, aPpsgGrid.InfoCardNodeNumber, aPpsgGrid.InfoFieldNodeNumber)
			For Each lRqSpecSet In lRqSpecSets
				Dim lParameterSpecSetDTO As ParameterPPSGFullDTO = ParameterSpecSetAssembler.Map(lRqSpecSet)
				lParameterSpecSetDTO.Unit = UnitPropertyHandler.GetTranslatedUnit(lParameterSpecSetDTO.Unit)
				' One query per row: a grid with N rows issues N cell queries.
				Dim lCells As List(Of RndvRqIiPpsgCell) = (From x In Session.Context.RndvRqIiPpsgCell Where x.RQ = aRequest AndAlso x.ICNODE = aPpsgGrid.InfoCardNodeNumber _
				                                           AndAlso x.IINODE = aPpsgGrid.InfoFieldNodeNumber AndAlso x.PR_SEQ = lRqSpecSet.PR_SEQ).ToList()

				Dim lAttributesDTO As New List(Of AttributeDTO)
				Dim lAttributeCells As List(Of RndvRqIiPpsgCell) = lCells.Where(Function(x) IsAttributeField(x)).ToList()
				' Every cell of the row, attribute cells included, is offered to SetPropertyValue
				' to fill the DTO's plain properties.
				For Each lPpsgCell In lCells
					SetPropertyValue(lParameterSpecSetDTO, lPpsgCell)
				Next

				' One entry is added for each possible attribute whatever cells the row has, so
				' all rows carry the same fixed attribute list.
				For Each lAttribute As RndvRqIiPpsgAu In lAttributes
					Dim lAttributeDTO = GetAttributeFromCell(lAttributeCells, lAttribute, aDownloadValueList)
					lAttributesDTO.Add(lAttributeDTO)
				Next

				Dim lDynamicAttributeCells As List(Of RndvRqIiPpsgCell) = lCells.Where(Function(x) IsDynamicAttributeField(x)).ToList()
				' Dynamic attributes are appended after the fixed ones; the helper also receives
				' the fixed list and the row's dynamic-attribute cells.
				lParameterSpecSetDTO.Attributes = lAttributesDTO.Concat(
					AddDynamicAttributesToList(aPpsgGrid, lParameterSpecSetDTO, lAttributesDTO, lDynamicAttributeCells))
				lSpecSets.Add(lParameterSpecSetDTO)
			Next

			' Sorted by OrderNumber in memory and exposed as IQueryable over the list, so any
			' further query on the result runs in memory, not in the database.
			Return lSpecSets.OrderBy(Function(x) x.OrderNumber).AsQueryable()
		End Function

		''' <summary>
		''' Returns the attribute records stored for one request info field; an empty list when
		''' there are none.
		''' </summary>
		Public Overloads Function GetPossibleAttributesOfPPSG(aRq As Decimal, aIcNode As Decimal, aIINode As Decimal) As List(Of RndvRqIiPpsgAu)
			Return (From x In Session.Context.RndvRqIiPpsgAu Where x.RQ = aRq AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIINode).ToList()
		End Function

		''' <summary>
		''' Checks tracked entities (Local) first, so a layout added by AddPpsgLayout in this
		''' session is found before it is saved, then falls back to the database.
		''' </summary>
		Public Overrides Function GetPpsgLayoutFields(aEntityId As Decimal, aEntityVersion As Decimal?, aIcNode As Decimal, aIiNode As Decimal) As List(Of PPSGLayoutColumnDTO)
			Dim lRqPpsgLayout As RndvRqIiLy = Nothing
			lRqPpsgLayout = Session.Context.RndvRqIiLy.Local.FirstOrDefault(Function(x) x.RQ = aEntityId AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode)
			If lRqPpsgLayout Is Nothing Then
				lRqPpsgLayout = Session.Context.RndvRqIiLy.FirstOrDefault(Function(x) x.RQ = aEntityId AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode)
			End If
			If lRqPpsgLayout Is Nothing Then
				Throw New BusinessException(GetTranslatedException("LayoutNotFound"))
			End If

			' A layout record whose LY_VERSION is -1 is treated the same as a missing layout.
			If lRqPpsgLayout.LY_VERSION = -1 Then
				Throw New BusinessException(GetTranslatedException("LayoutNotFound"))
			End If
			Return GetLayoutFields(lRqPpsgLayout.LY, lRqPpsgLayout.LY_VERSION)
		End Function

		''' <summary>
		''' Resolves the layout configured for the info field definition (matched on II and
		''' IE_VERSION) and records it against the request node pair with SEQ 1.
		''' </summary>
		Protected Overrides Function AddPpsgLayout(aInfoField As RndvRqIi) As RndvRqIiLy
			' IE_VERSION.Value throws when the info field carries no version.
			Dim lIEPP As RndvIePp = (From x In Session.Context.RndvIePp Where x.IE = aInfoField.II AndAlso x.IE_VERSION = aInfoField.IE_VERSION.Value).FirstOrDefault()
			If lIEPP Is Nothing Then
				Throw New BusinessException(GetTranslatedException("LayoutNotFound"))
			Else
				' The configured version is passed in, and the version returned by the
				' active-or-default lookup is what gets stored.
				Dim lVersion As Decimal = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvLy)(lIEPP.LY.Value, lIEPP.LY_VERSION.Value, True).Version

				Dim lRqPpsgLayout As New RndvRqIiLy() With {
						.RQ = aInfoField.RQ,
						.ICNODE = aInfoField.ICNODE,
						.IINODE = aInfoField.IINODE,
						.SEQ = 1,
						.LY = lIEPP.LY.Value,
						.LY_VERSION = lVersion
						}
				' Only added to the context; GetPpsgLayoutFields finds it through Local until it
				' is saved.
				Session.Context.RndvRqIiLy.Add(lRqPpsgLayout)
				Return lRqPpsgLayout
			End If
		End Function

		''' <summary>
		''' Builds one attribute record per distinct attribute number and resolved version among the
		''' layout's attribute columns.
		''' </summary>
		Friend Overrides Function GetAttributesFromLayoutFields(aInfoField As RndvRqIi, aLayoutFields As List(Of PPSGLayoutColumnDTO)) As List(Of RndvRqIiPpsgAu)
			Dim lAttributeList As New List(Of RndvRqIiPpsgAu)
			For Each lLayoutField In aLayoutFields
				If lLayoutField.IsAttributeField() Then
					' The layout field name of an attribute column holds the attribute number;
					' Integer.Parse throws if it is not numeric.
					Dim lAttributeNumber = Integer.Parse(lLayoutField.GetFieldNameFromLayout())
					' -1 is passed as the requested version, so the stored version is whatever the
					' active-or-default lookup returns.
					Dim lVersion = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvAu)(lAttributeNumber, -1, True).Version
					' Two columns for the same attribute resolve to the same version, so only the
					' first produces a record: columns for attribute 12 twice give one entry.
					If Not lAttributeList.Any(Function(x) x.AU = lAttributeNumber AndAlso x.AU_VERSION = lVersion) Then
						lAttributeList.Add(New RndvRqIiPpsgAu() With {.RQ = aInfoField.RQ, .ICNODE = aInfoField.ICNODE, .IINODE = aInfoField.IINODE, .AU = lAttributeNumber, .AU_VERSION = lVersion})
					End If
				End If
			Next
			Return lAttributeList
		End Function

		''' <summary>
		''' Only added to the context; the records come from GetAttributesFromLayoutFields or from a
		''' copy.
		''' </summary>
		Protected Overrides Sub AddAttributes(aAttributeList As List(Of RndvRqIiPpsgAu))
			Session.Context.RndvRqIiPpsgAu.AddRange(aAttributeList)
		End Sub

		''' <summary>
		''' Creates a grid row for each linked spec set whose frequency is Once; other frequencies
		''' are skipped.
		''' </summary>
		Protected Overrides Sub CreateSpecSetBasedOnLink(aInfoField As RndvRqIi, aSpecSets As IQueryable(Of RndvIpIePs), aLayoutFields As List(Of PPSGLayoutColumnDTO),
			                                             aPpPrs As List(Of RndvPpPr))

			For Each lLinkSpecSet As RndvIpIePs In aSpecSets
				If lLinkSpecSet.FREQ_TP = FrequencyType.Once Then
					Dim lRndvpr As RndvPr = (New NavigableRndvIpIePs(Session, lLinkSpecSet, True)).RndvPr
					' Matched on PR; if no entry matches, Nothing is passed to the assembler.
					Dim lRndvPpPr = aPpPrs.FirstOrDefault(Function(x) x.PR = lRndvpr.PR)
					Dim lParameterSpec As RqPpsgRowStub = ParameterSpecSetAssembler.Map(aInfoField, lLinkSpecSet, lRndvpr, lLinkSpecSet.PR_SEQ, lRndvPpPr)
					Dim lParameterAttributes As List(Of PPSGAttributeStub) = ParameterAttributeAssembler.Map(lLinkSpecSet.RndvIpIePsAu.ToList())
					' Rows are logged with NewRowHistorySetter; when a row with the same PR_SEQ
					' already exists it is updated instead of duplicated.
					CreateOrUpdatePpsgRow(lParameterSpec, lParameterAttributes, aLayoutFields, NewRowHistorySetter)
				End If
			Next
		End Sub

		''' <summary>
		''' Creates rows from spec DTOs, numbering them from aParamSequence upward.
		''' </summary>
		Protected Overrides Sub CreateSpecBasedOnInfoFieldDefinition(aSpecs As List(Of ParameterPPSGFullDTO), aLayoutFields As List(Of PPSGLayoutColumnDTO),
		                                                             aInfoField As RndvRqIi, aParamSequence As Integer)

			For Each lSpecDto As ParameterPPSGFullDTO In aSpecs
				If lSpecDto.FrequencyType = FrequencyType.Once Then
					Dim lParameterSpec As RqPpsgRowStub = ParameterSpecSetAssembler.Map(aInfoField, lSpecDto, aParamSequence)

					' Short description and description come from the parameter definition's
					' main-language values, not from the DTO.
					Dim lRndvPr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, lParameterSpec.PR, lParameterSpec.PR_VERSION)
					lParameterSpec.SHORT_DESC = lRndvPr.GetValueOfPrivateProperty("SHORT_DESC_MAIN")
					lParameterSpec.DESCRIPTION = lRndvPr.GetValueOfPrivateProperty("DESCRIPTION_MAIN")
					Dim lParameterAttributes As List(Of PPSGAttributeStub) = ParameterAttributeAssembler.Map(lSpecDto.Attributes.ToList())
					CreateOrUpdatePpsgRow(lParameterSpec, lParameterAttributes, aLayoutFields, NewRowHistorySetter)
					' Only Once specs use up a sequence number: starting at 5 with specs Once,
					' another type, Once gives rows 5 and 6. The parameter is ByVal, so the
					' caller's value is unchanged.
					aParamSequence = aParamSequence + 1
				End If
			Next
		End Sub

		''' <summary>
		''' Sequences below 1 are forced to 0: -2 and 0 both end as 0, while 1 and above are left as
		''' they are.
		''' </summary>
		Protected Overrides Sub VerifyAndUpdateSequences(aParent As InfoFieldDTO, aItems As List(Of ParameterPPSGFullDTO))
			For Each lFullDto As ParameterPPSGFullDTO In aItems
				If lFullDto.Sequence < 1 Then
					lFullDto.Sequence = 0
				End If
			Next
		End Sub

		''' <summary>
		''' Collects the stored row and cells of each existing spec, logs each row removal, then
		''' removes all rows and cells in two batches; specs flagged as new have nothing stored and
		''' are skipped.
		''' </summary>
		Public Overrides Function DeletePpsgRows(specList As List(Of ParameterPPSGFullDTO), aParent As InfoFieldDTO, aHistorySetter As IHistorySetter) As Boolean
			Dim lInfo As InfoFieldDTO = aParent

			Dim lRemovedPpsgRows As New List(Of RndvRqIiPpsgRow)
			Dim lRemovedPpsgCells As New List(Of RndvRqIiPpsgCell)
			For Each spec As ParameterPPSGFullDTO In specList
				If Not spec.IsNewEntity Then
					' Rows and cells are matched on the parent's node pair and the spec's Sequence
					' as PR_SEQ; ParentId, InfoCardNodeNumber and InfoFieldNodeNumber must have
					' values or .Value throws.
					Dim lPpsgRow As RndvRqIiPpsgRow = Session.Context.RndvRqIiPpsgRow.FirstOrDefault(
						Function(x) x.RQ = lInfo.ParentId.Value AndAlso x.ICNODE = lInfo.InfoCardNodeNumber.Value AndAlso x.IINODE = lInfo.InfoFieldNodeNumber.Value AndAlso
							x.PR_SEQ = spec.Sequence)
					Dim lPpsgCell As List(Of RndvRqIiPpsgCell) = (From x In Session.Context.RndvRqIiPpsgCell Where
						x.RQ = lInfo.ParentId.Value AndAlso x.ICNODE = lInfo.InfoCardNodeNumber.Value AndAlso x.IINODE = lInfo.InfoFieldNodeNumber.Value AndAlso
						x.PR_SEQ = spec.Sequence).ToList()
					lRemovedPpsgRows.Add(lPpsgRow)
					aHistorySetter.SetRemoveWhatString(lPpsgRow, GetWhatAdditionalProperties(lPpsgRow.RQ, lPpsgRow.IC, lPpsgRow.ICNODE, lPpsgRow.IINODE, lPpsgRow.PR_SEQ))
					lRemovedPpsgCells.AddRange(lPpsgCell)
				End If
			Next
			Session.Context.RndvRqIiPpsgRow.RemoveRange(lRemovedPpsgRows)
			Session.Context.RndvRqIiPpsgCell.RemoveRange(lRemovedPpsgCells)

			' True when at least one row or cell was queued for removal.
			Return lRemovedPpsgRows.Any() OrElse lRemovedPpsgCells.Any()
		End Function

		''' <summary>
		''' Upserts the row, then walks every layout column and upserts the matching cell from the
		''' stub's values or attributes; the result carries the row, whether it is new and whether
		''' anything changed.
		''' </summary>
		Protected Overrides Function CreateOrUpdatePpsgRow(aPpsgRowStub As RqPpsgRowStub, aPpsgRowAttributes As List(Of PPSGAttributeStub),
		                                                   aLayoutFields As List(Of PPSGLayoutColumnDTO), aRowHistorySetter As IHistorySetter) As CreateOrUpdateRowResult(Of RndvRqIiPpsgRow)


			' The row is resolved first because every cell takes its key and IC from it.
			Dim lNewRowResult As CreateOrUpdateRowResult(Of RndvRqIiPpsgRow) = CreateOrUpdateRowInternal(aPpsgRowStub, aRowHistorySetter)

			Dim lCellHistorySetter As IHistorySetter
			' Cells of a new row are logged as additions, cells of an existing row as updates.
			If lNewRowResult.IsNew Then
				lCellHistorySetter = NewCellHistorySetter
			Else
				lCellHistorySetter = UpdateCellHistorySetter
			End If

			For Each lColumn As PPSGLayoutColumnDTO In aLayoutFields
				If lColumn.IsValueField Then
					Dim lFieldName As String = lColumn.GetFieldNameFromLayout()
					If IsValueField(lFieldName) Then
						Dim lResult As Boolean = CreateOrUpdatePpsgCell(lNewRowResult.Row, aPpsgRowStub, lColumn, lFieldName, lCellHistorySetter)
						' Keeps IsUpdated once it is True, otherwise takes the cell's result; the
						' same as IsUpdated OrElse lResult.
						lNewRowResult.IsUpdated = If(lNewRowResult.IsUpdated, True, lResult)
					End If
				ElseIf lColumn.IsAttributeField() Then
					Dim lAttributeNumber = Integer.Parse(lColumn.GetFieldNameFromLayout())
					Dim lFieldName = GetAttributeColumnType(lAttributeNumber)
					' A column whose attribute is absent from the stub leaves any existing cell
					' untouched.
					If aPpsgRowAttributes.Any(Function(x) x.AU = lAttributeNumber) Then
						' With several values for one attribute, the one with the lowest AU_SEQ
						' fills the cell.
						Dim lCurrentValuePpsgAttribute = aPpsgRowAttributes.Where(Function(x) x.AU = lAttributeNumber).OrderBy(Function(x) x.AU_SEQ).FirstOrDefault()
						Dim lResult As Boolean = CreateOrUpdatePpsgCell(lNewRowResult.Row, lCurrentValuePpsgAttribute, lColumn, lFieldName, lCellHistorySetter)
						lNewRowResult.IsUpdated = If(lNewRowResult.IsUpdated, True, lResult)
					End If
				ElseIf lColumn.IsDynamicAttributeField() Then
					' The column gives the dynamic attribute's position; the stub's
					' DYNAMIC_ATTRIBUTES maps that SEQ to an attribute id. With no entry for the
					' SEQ the id stays 0 and the column type is built from 0 and the SEQ.
					Dim lDynamicAttributeNumberSeq As Decimal = lColumn.GetDynamicAttributeOrderNumber()
					Dim lDynamicAttributeNumber As Decimal = 0
					If aPpsgRowStub.DYNAMIC_ATTRIBUTES.Any(Function(x) x.SEQ = lDynamicAttributeNumberSeq) Then
						lDynamicAttributeNumber = aPpsgRowStub.DYNAMIC_ATTRIBUTES.FirstOrDefault(Function(x) x.SEQ = lDynamicAttributeNumberSeq).AU_ID
					End If
					Dim lFieldName = GetDynamicAttributeColumnType(lDynamicAttributeNumber, lDynamicAttributeNumberSeq)
					Dim lCurrentValuePpsgAttribute = aPpsgRowAttributes.Where(Function(x) x.AU = lDynamicAttributeNumber).OrderBy(Function(x) x.AU_SEQ).FirstOrDefault()
					' Without a matching attribute value the cell is left as it is.
					If lCurrentValuePpsgAttribute IsNot Nothing Then
						Dim lResult As Boolean = CreateOrUpdatePpsgCell(lNewRowResult.Row, lCurrentValuePpsgAttribute, lColumn, lFieldName, lCellHistorySetter)
						lNewRowResult.IsUpdated = If(lNewRowResult.IsUpdated, True, lResult)
					End If
				End If
			Next
			Return lNewRowResult
		End Function

		''' <summary>
		''' Converts a DTO into a row stub and attribute stubs, fills the dynamic attributes allowed
		''' for the parameter at this sequence and the main unit property, then writes through
		''' CreateOrUpdatePpsgRow.
		''' </summary>
		Protected Overrides Function AddOrUpdatePpsgRow(aNewSpec As ParameterPPSGFullDTO, aParent As InfoFieldDTO, aLayoutColumns As List(Of PPSGLayoutColumnDTO),
		                                                aRowHistorySetter As IHistorySetter, Optional aLayoutDetails As List(Of LayoutDetailDTO) = Nothing) As Boolean
			Dim lParameterSpecStub As RqPpsgRowStub = ParameterSpecSetAssembler.Map(aNewSpec, aParent)
			Dim lAttributeStub As List(Of PPSGAttributeStub) = ParameterAttributeAssembler.Map(aNewSpec.Attributes.ToList())
			' ParameterDefinition.Value throws if the DTO has no parameter definition.
			lParameterSpecStub.DYNAMIC_ATTRIBUTES = DynamicAttributeUtils.GetPossibleDynamicAttributesForParameter(Session, aParent, aNewSpec.ParameterDefinition.Value, aNewSpec.Sequence)
			lParameterSpecStub.UNIT = UnitPropertyHandler.GetUnitMainProperty(aNewSpec.Unit)
			' True when the row or any of its cells changed.
			Return CreateOrUpdatePpsgRow(lParameterSpecStub, lAttributeStub, aLayoutColumns, aRowHistorySetter).IsUpdated
		End Function

		''' <summary>
		''' Gathers descriptive values for a history entry: info field texts, the row's short
		''' description and, when aLySequence is given, the cell's title and value.
		''' </summary>
		Protected Overrides Function GetWhatAdditionalProperties(aRq As Decimal, aIc As Decimal, aIcNode As Decimal, aIiNode As Decimal, aPrSequence As Decimal,
		                                                        Optional aVersion As Nullable(Of Decimal) = Nothing, Optional aLySequence As Decimal? = Nothing) As Dictionary(Of String, Object)
			Dim lWhatAdditionalProperties As New Dictionary(Of String, Object)

			Dim lRqInfoField As RndvRqIi = Session.Context.RndvRqIi.Where(Function(x) x.RQ = aRq AndAlso x.IC = aIc AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).FirstOrDefault()
			If lRqInfoField IsNot Nothing Then
				lWhatAdditionalProperties.Add("II_SHORT_DESC", lRqInfoField?.II_SHORT_DESC)
				lWhatAdditionalProperties.Add("DSP_TITLE", lRqInfoField?.DSP_TITLE)
			End If

			' Unlike the other lookups in this class, the database is queried before Local, so a
			' row added in this session is found only by the fallback.
			Dim lPpsgRow As RndvRqIiPpsgRow = Session.Context.RndvRqIiPpsgRow.Where(
				Function(x) x.RQ = aRq AndAlso x.IC = aIc AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode AndAlso x.PR_SEQ = aPrSequence).FirstOrDefault()
			If lPpsgRow Is Nothing Then
				lPpsgRow = Session.Context.RndvRqIiPpsgRow.Local.Where(Function(x) x.RQ = aRq AndAlso x.IC = aIc AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode AndAlso x.PR_SEQ = aPrSequence).
					FirstOrDefault()
				' The PR_SEQ key is added only on this fallback branch; if the row is in neither
				' place the value is Nothing.
				lWhatAdditionalProperties.Add("PR_SEQ", lPpsgRow?.PR_SEQ.ToString())
			End If

			If lPpsgRow IsNot Nothing Then
				lWhatAdditionalProperties.Add("SHORT_DESC", lPpsgRow?.SHORT_DESC)
			End If

			' None of the calls in this class pass aLySequence.
			If aLySequence.HasValue Then
				Dim lPpsgCell As RndvRqIiPpsgCell =
				Session.Context.RndvRqIiPpsgCell.Where(
					Function(x) x.RQ = aRq AndAlso x.IC = aIc AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode AndAlso x.PR_SEQ = aPrSequence AndAlso x.LY_SEQ = aLySequence.Value).FirstOrDefault()

				If lPpsgCell Is Nothing Then
					lPpsgCell =
						Session.Context.RndvRqIiPpsgCell.Local.Where(
							Function(x) x.RQ = aRq AndAlso x.IC = aIc AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode AndAlso x.PR_SEQ = aPrSequence AndAlso x.LY_SEQ = aLySequence.Value).FirstOrDefault
				End If
				If lPpsgCell IsNot Nothing Then
					lWhatAdditionalProperties.Add("LY_DSP_TITLE", lPpsgCell?.LY_DSP_TITLE)
					' A numeric cell is logged under VALUE, otherwise its text under VALUE_S; only
					' one of the two keys is present.
					If lPpsgCell.VALUE.HasValue Then
						lWhatAdditionalProperties.Add("VALUE", lPpsgCell.VALUE.Value.ToString())
					Else
						lWhatAdditionalProperties.Add("VALUE_S", lPpsgCell.VALUE_S)
					End If
				End If
			End If
			Return lWhatAdditionalProperties
		End Function

#End Region

#Region " Overloaded private methods "

		''' <summary>
		''' Finds the row by request, node pair and PR_SEQ (Local first, then database) and either
		''' updates it or creates it.
		''' </summary>
		Private Function CreateOrUpdateRowInternal(lPpsgRowStub As RqPpsgRowStub, aRowHistorySetter As IHistorySetter) As CreateOrUpdateRowResult(Of RndvRqIiPpsgRow)
			Dim lNewResult As New CreateOrUpdateRowResult(Of RndvRqIiPpsgRow)
			Dim lSpecSet As RndvRqIiPpsgRow = Session.Context.RndvRqIiPpsgRow.Local.FirstOrDefault(
				Function(x) x.RQ = lPpsgRowStub.RQ AndAlso x.ICNODE = lPpsgRowStub.ICNODE AndAlso x.IINODE = lPpsgRowStub.IINODE AndAlso x.PR_SEQ = lPpsgRowStub.PR_SEQ)
			If lSpecSet Is Nothing Then
				lSpecSet = Session.Context.RndvRqIiPpsgRow.FirstOrDefault(Function(x) x.RQ = lPpsgRowStub.RQ AndAlso x.ICNODE = lPpsgRowStub.ICNODE AndAlso
					x.IINODE = lPpsgRowStub.IINODE AndAlso x.PR_SEQ = lPpsgRowStub.PR_SEQ)
			End If

			If lSpecSet IsNot Nothing Then
				' Only FORMAT, FREQ_TP, ORDER_NUMBER and UNIT are compared and copied; other stub
				' fields, such as descriptions, are not applied to an existing row.
				If lSpecSet.FORMAT <> lPpsgRowStub.FORMAT OrElse lSpecSet.FREQ_TP <> lPpsgRowStub.FREQ_TP OrElse lSpecSet.ORDER_NUMBER <> lPpsgRowStub.ORDER_NUMBER OrElse
					lSpecSet.UNIT <> lPpsgRowStub.UNIT Then

					lSpecSet.FORMAT = lPpsgRowStub.FORMAT
					lSpecSet.FREQ_TP = lPpsgRowStub.FREQ_TP
					lSpecSet.ORDER_NUMBER = lPpsgRowStub.ORDER_NUMBER
					lSpecSet.UNIT = lPpsgRowStub.UNIT
					lNewResult.IsUpdated = True
				End If

				lNewResult.IsNew = False
				' The update entry is written even when nothing differed; IsUpdated tells whether
				' anything did.
				aRowHistorySetter.SetUpdateWhatString(lSpecSet, GetWhatAdditionalProperties(lSpecSet.RQ, lSpecSet.IC, lSpecSet.ICNODE, lSpecSet.IINODE, lSpecSet.PR_SEQ))
			Else
				' A newly created row always counts as updated.
				lSpecSet = CreatePpsgRowEntity(lPpsgRowStub, aRowHistorySetter)
				lNewResult.IsUpdated = True
				lNewResult.IsNew = True
			End If
			lNewResult.Row = lSpecSet
			Return lNewResult
		End Function

		''' <summary>
		''' Maps the stub to a new row, fills its short description and description from the
		''' parameter definition's main-language values, logs the addition and adds it to the
		''' context.
		''' </summary>
		Private Function CreatePpsgRowEntity(lPpsgRowStub As RqPpsgRowStub, aRowHistorySetter As IHistorySetter) As RndvRqIiPpsgRow
			Dim lPpsgRow As RndvRqIiPpsgRow = ParameterSpecSetAssembler.Map(lPpsgRowStub)
			Dim lRndvPr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, lPpsgRow.PR, lPpsgRow.PR_VERSION)
			lPpsgRow.SHORT_DESC = lRndvPr.GetValueOfPrivateProperty("SHORT_DESC_MAIN")
			lPpsgRow.DESCRIPTION = lRndvPr.GetValueOfPrivateProperty("DESCRIPTION_MAIN")
			aRowHistorySetter.SetAddWhatString(lPpsgRow, GetWhatAdditionalProperties(lPpsgRow.RQ, lPpsgRow.IC, lPpsgRow.ICNODE, lPpsgRow.IINODE, lPpsgRow.PR_SEQ))
			Session.Context.RndvRqIiPpsgRow.Add(lPpsgRow)
			Return lPpsgRow
		End Function

		''' <summary>
		''' Copy variant: maps a source row onto request aRq and then takes the same steps as the
		''' stub overload.
		''' </summary>
		Private Sub CreatePpsgRowEntity(aPpsgRow As RndvRqIiPpsgRow, aRowHistorySetter As IHistorySetter, aRq As Decimal)
			Dim lPpsgRow As RndvRqIiPpsgRow = ParameterSpecSetAssembler.Map(aPpsgRow, aRq)
			Dim lRndvPr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, lPpsgRow.PR, lPpsgRow.PR_VERSION)
			lPpsgRow.SHORT_DESC = lRndvPr.GetValueOfPrivateProperty("SHORT_DESC_MAIN")
			lPpsgRow.DESCRIPTION = lRndvPr.GetValueOfPrivateProperty("DESCRIPTION_MAIN")
			aRowHistorySetter.SetAddWhatString(lPpsgRow, GetWhatAdditionalProperties(lPpsgRow.RQ, lPpsgRow.IC, lPpsgRow.ICNODE, lPpsgRow.IINODE, lPpsgRow.PR_SEQ))
			Session.Context.RndvRqIiPpsgRow.Add(lPpsgRow)
		End Sub

		''' <summary>
		''' Value columns: PPSGPropertyValue picks the value for the field name out of the row stub.
		''' </summary>
		Private Function CreateOrUpdatePpsgCell(aPpsgRow As RndvRqIiPpsgRow, aPpsgRowStub As PpsgRowStub, aColumn As PPSGLayoutColumnDTO,
		                                        aFieldName As String, aHistorySetter As IHistorySetter) As Boolean
			Dim lValueList As Values(Of RndvRqIiPpsgCell) = PPSGPropertyValue.GetPropertyValue(Of RndvRqIiPpsgCell)(aFieldName, aPpsgRowStub)
			Return CreateOrUpgradePpsgCellInternal(aPpsgRow.RQ, aPpsgRow.IC, aPpsgRow.ICNODE, aPpsgRow.IINODE, aPpsgRow.PR_SEQ, aColumn, aFieldName, lValueList, aHistorySetter)
		End Function

		Private Function CreateOrUpdatePpsgCell(aPpsgRow As RndvRqIiPpsgRow, aPpsgAttributeStub As PPSGAttributeStub, aColumn As PPSGLayoutColumnDTO,
		                                        aFieldName As String, aHistorySetter As IHistorySetter) As Boolean
			' Text falls back to VALUE_S when VALUE is empty, and special integer or significance
			' formats always keep VALUE_S. A numeric VALUE also fills the number, parsed with
			' invariant culture: VALUE "12.5" gives text "12.5" and number 12.5, while an empty
			' VALUE with VALUE_S "abc" gives text "abc" and no number.
			Dim lValueList As New Values(Of RndvRqIiPpsgCell) With {
				.ValueS = If(String.IsNullOrEmpty(aPpsgAttributeStub.VALUE), aPpsgAttributeStub.VALUE_S, aPpsgAttributeStub.VALUE)
			}
			If HasSpecialIntegerFormat(aPpsgAttributeStub) OrElse HasSignificanceFormat(aPpsgAttributeStub) Then
				lValueList.ValueS = aPpsgAttributeStub.VALUE_S
			End If
			If IsNumeric(aPpsgAttributeStub.VALUE) Then
				lValueList.ValueF = Double.Parse(aPpsgAttributeStub.VALUE, CultureInfo.InvariantCulture)
			End If

			Return CreateOrUpgradePpsgCellInternal(aPpsgRow.RQ, aPpsgRow.IC, aPpsgRow.ICNODE, aPpsgRow.IINODE, aPpsgRow.PR_SEQ, aColumn, aFieldName, lValueList, aHistorySetter, aPpsgAttributeStub)
		End Function

		''' <summary>
		''' Builds a value list from a stored cell's number and text and creates a cell under the
		''' given row's key.
		''' </summary>
		Private Function CreatePpsgCell(aSourcePpsgRow As RndvRqIiPpsgRow, aSourcePpsgCell As RndvRqIiPpsgCell, aColumn As PPSGLayoutColumnDTO, aFieldName As String,
		                                aHistorySetter As IHistorySetter) As RndvRqIiPpsgCell
			Dim lValueList As New Values(Of RndvRqIiPpsgCell) With {
				.ValueF = aSourcePpsgCell.VALUE,
				.ValueS = aSourcePpsgCell.VALUE_S
			}

			Return CreatePpsgCellEntity(aSourcePpsgRow.RQ, aSourcePpsgRow.IC, aSourcePpsgRow.ICNODE, aSourcePpsgRow.IINODE, aSourcePpsgRow.PR_SEQ, aColumn, aFieldName, lValueList, aHistorySetter)
		End Function

		''' <summary>
		''' Creates and registers a cell keyed by the row key plus the column's LY_SEQ, carrying the
		''' column's display title, layout and layout version.
		''' </summary>
		Private Function CreatePpsgCellEntity(
			aRq As Decimal, aIc As Decimal, aIcNode As Decimal, aIiNode As Decimal, aPrSeq As Decimal, aColumn As PPSGLayoutColumnDTO, aFieldName As String,
			lValue As Values(Of RndvRqIiPpsgCell), aHistorySetter As IHistorySetter, Optional aPpsgAttributeStub As PPSGAttributeStub = Nothing) As RndvRqIiPpsgCell

			Dim lPpsgCellEntity As New RndvRqIiPpsgCell() With
					{
					.RQ = aRq,
					.IC = aIc,
					.ICNODE = aIcNode,
					.IINODE = aIiNode,
					.COL_TP = aFieldName,
					.VALUE = lValue.ValueF,
					.PR_SEQ = aPrSeq,
					.LY_DSP_TITLE = aColumn.DISPLAY_TITLE,
					.LY_SEQ = aColumn.SEQ,
					.LY = aColumn.LY,
					.LY_VERSION = aColumn.LY_VERSION
				}
			' Attribute and dynamic-attribute cells get a format and a localization delegate from
			' the translator; plain value cells get neither.
			If aColumn.IsAttributeField() OrElse aColumn.IsDynamicAttributeField() Then
				lPpsgCellEntity.InternalFormat = AttributeTranslatorPPSG.GetFormatForAttributes(aColumn, aPpsgAttributeStub, lPpsgCellEntity)
				lPpsgCellEntity.AddLanguageInstanceDelegate = AttributeTranslatorPPSG.GetReferenceForLocalizationDelegate()
			End If
			' VALUE_S is assigned only after the attribute format and localization delegate are
			' set on the entity.
			lPpsgCellEntity.VALUE_S = lValue.ValueS
			Session.Context.RndvRqIiPpsgCell.Add(lPpsgCellEntity)
			aHistorySetter.SetAddWhatString(lPpsgCellEntity,
											GetWhatAdditionalProperties(lPpsgCellEntity.RQ, lPpsgCellEntity.IC, lPpsgCellEntity.ICNODE, lPpsgCellEntity.IINODE, lPpsgCellEntity.PR_SEQ))
			Return lPpsgCellEntity
		End Function

		''' <summary>
		''' Copy variant: maps a stored cell onto request aRq; attribute cells also receive their
		''' main-language text from the source's VALUE_S_MAIN.
		''' </summary>
		Private Sub CreatePpsgCellEntity(aPpsgCell As RndvRqIiPpsgCell, aHistorySetter As IHistorySetter, aRq As Decimal)
			Dim lPpsgCellEntity As RndvRqIiPpsgCell = ParameterSpecSetAssembler.Map(aPpsgCell, aRq)
			If IsDynamicAttributeField(lPpsgCellEntity) OrElse IsAttributeField(lPpsgCellEntity) Then
				AttributeTranslatorPPSG.SetValueMainForOtherLangThanDefault(lPpsgCellEntity, aPpsgCell.VALUE_S_MAIN)
			End If
			Session.Context.RndvRqIiPpsgCell.Add(lPpsgCellEntity)
			aHistorySetter.SetAddWhatString(lPpsgCellEntity, GetWhatAdditionalProperties(lPpsgCellEntity.RQ, lPpsgCellEntity.IC, lPpsgCellEntity.ICNODE, lPpsgCellEntity.IINODE,
			                                                                             lPpsgCellEntity.PR_SEQ))
		End Sub

		''' <summary>
		''' Central cell upsert, matched on request, node pair, PR_SEQ and the column's LY_SEQ (IC
		''' is not part of the match), Local first, then database. Existing cell with a value:
		''' format refreshed and value set, changed only if SetValueFor reports it. Existing cell
		''' without a value: removed. No cell but a value: created. No cell and no value: nothing
		''' happens and False is returned.
		''' </summary>
		Private Function CreateOrUpgradePpsgCellInternal(aRq As Decimal, aIc As Decimal, aIcNode As Decimal, aIiNode As Decimal, aPrSeq As Decimal,
		                                                 aColumn As PPSGLayoutColumnDTO, aFieldName As String, aValue As Values(Of RndvRqIiPpsgCell),
		                                                 aHistorySetter As IHistorySetter, Optional aPpsgAttributeStub As PPSGAttributeStub = Nothing) As Boolean
			Dim lPpsgCellEntity As RndvRqIiPpsgCell = Session.Context.RndvRqIiPpsgCell.Local.FirstOrDefault(
				Function(x) x.RQ = aRq AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode AndAlso x.PR_SEQ = aPrSeq AndAlso x.LY_SEQ = aColumn.SEQ)
			Dim lHasChanged As Boolean = False
			If lPpsgCellEntity Is Nothing Then
				lPpsgCellEntity = Session.Context.RndvRqIiPpsgCell.FirstOrDefault(Function(x) x.RQ = aRq AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode AndAlso x.PR_SEQ = aPrSeq AndAlso
					x.LY_SEQ = aColumn.SEQ)
			End If
			If lPpsgCellEntity IsNot Nothing Then
				If aValue.HasValue Then
					Dim lScopedFormat As String = AttributeTranslatorPPSG.GetFormatForAttributes(aColumn, aPpsgAttributeStub, lPpsgCellEntity)
					' A Nothing format keeps the cell's current InternalFormat.
					If lScopedFormat IsNot Nothing Then
						lPpsgCellEntity.InternalFormat = lScopedFormat
					End If
					lHasChanged = aValue.SetValueFor(lPpsgCellEntity)
					aHistorySetter.SetUpdateWhatString(lPpsgCellEntity,
					                                   GetWhatAdditionalProperties(lPpsgCellEntity.RQ, lPpsgCellEntity.IC, lPpsgCellEntity.ICNODE, lPpsgCellEntity.IINODE,
					                                                               lPpsgCellEntity.PR_SEQ))
				Else
					lPpsgCellEntity.VALUE_S = Nothing
					' An empty value list deletes the stored cell and always reports a change.
					Session.Context.RndvRqIiPpsgCell.Remove(lPpsgCellEntity)
					aHistorySetter.SetRemoveWhatString(lPpsgCellEntity,
					                                   GetWhatAdditionalProperties(lPpsgCellEntity.RQ, lPpsgCellEntity.IC, lPpsgCellEntity.ICNODE, lPpsgCellEntity.IINODE,
					                                                               lPpsgCellEntity.PR_SEQ))
					lHasChanged = True
				End If
			Else
				If aValue.HasValue() Then
					lPpsgCellEntity = CreatePpsgCellEntity(aRq, aIc, aIcNode, aIiNode, aPrSeq, aColumn, aFieldName, aValue, aHistorySetter, aPpsgAttributeStub)
					lHasChanged = True
				End If
			End If
			If lHasChanged Then
				' For attribute columns the translator returns the cell with its value list
				' refreshed after any change, removal included.
				If aColumn.IsAttributeField() OrElse aColumn.IsDynamicAttributeField() Then
					lPpsgCellEntity = AttributeTranslatorPPSG.GetCellValueListUpdated(aColumn, lPpsgCellEntity, aPpsgAttributeStub)
				End If
			End If
			Return lHasChanged
		End Function

		''' <summary>
		''' Copies a layout record to request aRq, keeping node pair, layout, layout version and
		''' SEQ.
		''' </summary>
		Private Overloads Sub AddPpsgLayout(aPpsgLayout As RndvRqIiLy, aRq As Decimal)
			Dim lRqPpsgLayout = New RndvRqIiLy() With
					{
					.RQ = aRq,
					.ICNODE = aPpsgLayout.ICNODE,
					.IINODE = aPpsgLayout.IINODE,
					.LY = aPpsgLayout.LY,
					.LY_VERSION = aPpsgLayout.LY_VERSION,
					.SEQ = aPpsgLayout.SEQ
				}
			Session.Context.RndvRqIiLy.Add(lRqPpsgLayout)
		End Sub

#End Region

#Region " Copy "

		''' <summary>
		''' Copies a request info field's grid from one request to another in this order: layout,
		''' attribute records, rows, cells, cell language texts, then calculation formulas.
		''' Everything is only added to the context, and each row and cell addition is logged as
		''' new.
		''' </summary>
		Public Sub CopyPpsgInfoField(aInfoCard As Decimal, aIcNode As Decimal, aIiNode As Decimal, aSourceRequestId As Decimal, aDestinationRequestId As Decimal)
			'Copy RndvRqIiLy
			Dim lInfoFieldLayout As RndvRqIiLy = Session.Context.RndvRqIiLy.FirstOrDefault(Function(x) x.RQ = aSourceRequestId AndAlso x.ICNODE = aIcNode AndAlso
				                                                                              x.IINODE = aIiNode)
			' The layout is matched without the info card, while the later queries also filter on
			' aInfoCard; a source layout must exist because AddPpsgLayout reads its fields.
			AddPpsgLayout(lInfoFieldLayout, aDestinationRequestId)

			'Copy RndvRqIiPpsgAu
			Dim lPpsgAttributes As List(Of RndvRqIiPpsgAu) =
					(From x In Session.Context.RndvRqIiPpsgAu Where x.RQ = aSourceRequestId AndAlso x.ICNODE = aIcNode AndAlso
						x.IINODE = aIiNode).ToList()
			Dim lNewPpsgAttributes As List(Of RndvRqIiPpsgAu) = New List(Of RndvRqIiPpsgAu)()
			For Each lPpsgAttributeEntity As RndvRqIiPpsgAu In lPpsgAttributes
				' Only the key, attribute number and attribute version are carried over to the
				' destination.
				lNewPpsgAttributes.Add(New RndvRqIiPpsgAu() _
					With {.RQ = aDestinationRequestId, .ICNODE = lPpsgAttributeEntity.ICNODE, .IINODE = lPpsgAttributeEntity.IINODE, .AU = lPpsgAttributeEntity.AU, .AU_VERSION = lPpsgAttributeEntity.AU_VERSION})
			Next
			AddAttributes(lNewPpsgAttributes)

			'Copy RndvRqIiPpsgRow
			Dim lRqIiPpsgRows As List(Of RndvRqIiPpsgRow) = (From x In Session.Context.RndvRqIiPpsgRow Where x.RQ = aSourceRequestId AndAlso x.IC = aInfoCard AndAlso
					x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).ToList()
			For Each lRndvRqIiPpsgRow In lRqIiPpsgRows
				' Each copied row gets its descriptions re-read from the parameter definition
				' instead of keeping the source row's.
				CreatePpsgRowEntity(lRndvRqIiPpsgRow, NewRowHistorySetter, aDestinationRequestId)
			Next

			'Copy RndvRqIiPpsgCell
			Dim lSourcePpsgCells As List(Of RndvRqIiPpsgCell) = (From x In Session.Context.RndvRqIiPpsgCell Where x.RQ = aSourceRequestId AndAlso x.IC = aInfoCard AndAlso
					x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).ToList()
			For Each lPpsgCell As RndvRqIiPpsgCell In lSourcePpsgCells
				CreatePpsgCellEntity(lPpsgCell, NewCellHistorySetter, aDestinationRequestId)
			Next

			' RndvRqIiPpsgCellLang
			Dim lSourceCellLang As List(Of RndvRqIiPpsgCellLang) = (From x In Session.Context.RndvRqIiPpsgCellLang Where x.RQ = aSourceRequestId AndAlso x.IC = aInfoCard _
				                                                       AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).ToList()
			Dim lNewCellsLang As New List(Of RndvRqIiPpsgCellLang)
			For Each lCellLang In lSourceCellLang
				' Language texts are mapped onto the destination request as whole records and
				' added without history entries.
				Dim lNewCellLang As RndvRqIiPpsgCellLang = ParameterSpecSetAssembler.Map(lCellLang, aDestinationRequestId)
				lNewCellsLang.Add(lNewCellLang)
			Next

			Session.Context.RndvRqIiPpsgCellLang.AddRange(lNewCellsLang)

			' RndvRqIiFormula
			Dim lCalculationFormulas As List(Of RndvRqIiFormula) = (From x In Session.Context.RndvRqIiFormula Where x.RQ = aSourceRequestId AndAlso x.IC = aInfoCard AndAlso
					x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).ToList()
			For Each lCalculationFormula In lCalculationFormulas
				' Formula copying is delegated to the formula helper, one formula at a time.
				InfoFieldFormulas.CopyCalculationFormula(lCalculationFormula, aDestinationRequestId)
			Next
		End Sub

#End Region

	End Class
End Namespace

' Builds, loads and saves formulation builder sheets, a grid whose columns are formulations, each
' tied to a request, and whose rows are materials with one cell per column. A new sheet gets fresh
' ids and one empty column. A stored sheet reads every column's request materials, builds one tree
' per column and merges the trees into shared rows. Rows can also be added from a bill of material
' explosion, a single material or a stored formula workbench, and all of these paths end in
' LoadAllData for attributes and prices. Save creates missing requests, updates the sheet and
' columns, then writes each column in a parallel task on its own session and commits those
' sessions only if every task succeeded. Helpers are created lazily on this instance's session.
Imports System.Collections.Concurrent
Imports System.Data.Entity
Imports System.Globalization
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.CustomFunctionTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.FWB

Public Class FormulationBuilder
	Inherits RnD.BusinessLayer.EF.Base.BusinessObject
	Implements IFormulationBuilder

	''' <summary>
	''' Shared by all instances; receives the styling warnings, styling errors and per-column save
	''' failures.
	''' </summary>
	Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(FormulationBuilder))

	''' <summary>
	''' Sequence used for row ids; column ids come from the typed sequence of RndvFbSheetColumn
	''' instead.
	''' </summary>
	Const ROW_SEQ_NAME As String = "RndvFbSheetRow"

	''' <summary>
	''' Together with cAttributeDbPref this selects the RndvPref row whose value is the id of the
	''' one attribute shown per row.
	''' </summary>
	Const cPrefType = "fwb"
	Const cAttributeDbPref = "builderAttribute"
	''' <summary>
	''' Zero; used as the header rescaled quantity and to reset cell quantities, and also assigned
	''' to RQ for columns created while loading as a specification, so Save later creates a request
	''' for them.
	''' </summary>
	Const Header_Quantity As Double = 0

	''' <summary>
	''' Stays Nothing while the preference row is missing, so the preference query runs again on
	''' every read of AttributePref until a row exists.
	''' </summary>
	Private mAttributeId As Decimal? = Nothing
	''' <summary>
	''' Resolved once by AttributeStyling, and also reused in the error message when the styling
	''' call fails.
	''' </summary>
	Private mCustomFunctionName As String = "FormulationBuilderAttributeStyling"
	''' <summary>
	''' Each of these fields is filled on first use by its property, from this instance's Session,
	''' so an instance never mixes helpers from two sessions; Save relies on this by building a new
	''' FormulationBuilder per task session.
	''' </summary>
	Private mAttributeStylingCustomFunction As IFormulationBuilderAttributeStyling
	Private mBillOfMaterialExplosion As RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial.IBillOfMaterialExplosion
	Private mFormulationMaterials As IFormulationMaterials
	Private mSpecification As ISpecification
	Private mMaterialPrices As TempBuilderPrices
	Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
	Private mRequest As RnD.BusinessLayer.Interfaces.Request.IRequest


	''' <summary>
	''' Returns Nothing when no custom function is registered; the field then stays Nothing, so the
	''' resolver is asked again and the warning is logged again on each read, once per row and
	''' attribute in BuildAttributes.
	''' </summary>
	Private ReadOnly Property AttributeStyling As IFormulationBuilderAttributeStyling
		Get
			If mAttributeStylingCustomFunction Is Nothing Then
				mAttributeStylingCustomFunction = Session.CustomFunctionResolver.GetCustomFunction(Of IFormulationBuilderAttributeStyling)(mCustomFunctionName)
				If mAttributeStylingCustomFunction Is Nothing Then
					Log.Warn("Custom function of type IFormulationBuilderAttributeStyling not found. Attributes styling not applied.")
				End If
			End If
			Return mAttributeStylingCustomFunction
		End Get
	End Property

	Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection))
		MyBase.New(aSession)
	End Sub

	''' <summary>
	''' Comes from a container built on the current Session, so the explosion runs in the same
	''' context as the rest of this instance.
	''' </summary>
	Private ReadOnly Property BillOfMaterialExplosion As BillOfMaterial.IBillOfMaterialExplosion
		Get
			If mBillOfMaterialExplosion Is Nothing Then
				mBillOfMaterialExplosion = New RnD.BusinessLayer.EF.Factory.BelmebexIoCContainer(Session).Instance.BillOfMaterialExplosion
			End If
			Return mBillOfMaterialExplosion
		End Get
	End Property

	Private ReadOnly Property Request As RnD.BusinessLayer.Interfaces.Request.IRequest
		Get
			If mRequest Is Nothing Then
				mRequest = New RnD.BusinessLayer.EF.Request.Request(Session)
			End If
			Return mRequest
		End Get
	End Property

	Private ReadOnly Property FormulationMaterials As RnD.BusinessLayer.Interfaces.FWB.Formulation.IFormulationMaterials
		Get
			If mFormulationMaterials Is Nothing Then
				mFormulationMaterials = New Formulation.FormulationMaterials(Session)
			End If
			Return mFormulationMaterials
		End Get
	End Property

	Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
		Get
			If mTimeZone Is Nothing Then
				mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
			End If
			Return mTimeZone
		End Get
	End Property

	''' <summary>
	''' Parses with the invariant culture, so the stored value must use a dot as decimal separator.
	''' Returns 0 when no preference exists; the attribute queries then look for attribute id 0.
	''' </summary>
	Private ReadOnly Property AttributePref As Decimal
		Get
			' get attributes pref on first usage.
			If Not mAttributeId.HasValue Then
				Dim lPref = Session.Context.RndvPref.FirstOrDefault(Function(x) x.PREF_TP = cPrefType AndAlso x.PREF_NAME = cAttributeDbPref)
				If lPref IsNot Nothing Then
					mAttributeId = Convert.ToDecimal(lPref.PREF_VALUE, CultureInfo.InvariantCulture)
				End If
			End If
			If Not mAttributeId.HasValue Then
				Return 0
			End If
			Return mAttributeId.Value
		End Get
	End Property

	Private ReadOnly Property Specification As RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification
		Get
			If mSpecification Is Nothing Then
				mSpecification = New RnD.BusinessLayer.EF.Factory.BelmebexIoCContainer(Session).Instance.Specification
			End If
			Return mSpecification
		End Get
	End Property

	Private ReadOnly Property MaterialPrices As TempBuilderPrices
		Get
			If mMaterialPrices Is Nothing Then
				mMaterialPrices = New TempBuilderPrices(Session)
			End If
			Return mMaterialPrices
		End Get
	End Property

	''' <summary>
	''' Each trigger call builds a fresh quantity calculation object on the current session and
	''' returns its result unchanged; nothing is kept between calls.
	''' </summary>
	Public Function TriggerCalculations(aCalculationParameters As FormulationBuilderTriggerCalculationsParameters) As FormulationBuilderResultDTO Implements IFormulationBuilder.TriggerCalculations
		Dim lQuantityCalculations As New FormulationBuilderQuantityCalculations(Session)
		Return lQuantityCalculations.OnMaterialTriggerCalculations(aCalculationParameters)
	End Function

	''' <summary>
	''' Recalculates all rows and formulations after a material is removed from the whole sheet.
	''' </summary>
	Public Function TriggerCalculationsOnRemove(aParameters As FormulationBuilderTriggerCalculationsOnRemoveParameters) As FormulationBuilderResultForAllDTO Implements IFormulationBuilder.TriggerCalculationsOnRemove
		Dim lQuantityCalculations As New FormulationBuilderQuantityCalculations(Session)
		Return lQuantityCalculations.OnMaterialRemove(aParameters.Materials, aParameters.Formulations, aParameters.RemovedValues, aParameters.RemovedMaterial)
	End Function

	''' <summary>
	''' Same as above for a single row's cells, given the value they held before removal.
	''' </summary>
	Public Function TriggerCalculationsOnRemoveSingle(aParameters As FormulationBuilderTriggerCalculationsOnRemoveSingleParameters) As FormulationBuilderResultDTO Implements IFormulationBuilder.TriggerCalculationsOnRemoveSingle
		Dim lQuantityCalculations As New FormulationBuilderQuantityCalculations(Session)
		Return lQuantityCalculations.OnMaterialRemoveSingle(aParameters.Cells, aParameters.OldValue, aParameters.RemovedMaterial)
	End Function

	Public Function TriggerCalculationsOnMaterialMove(aParameters As FormulationBuilderTriggerCalculationsOnMaterialMoveParameters) As FormulationBuilderResultForAllDTO Implements IFormulationBuilder.TriggerCalculationsOnMaterialMove
		Dim lQuantityCalculations As New FormulationBuilderQuantityCalculations(Session)
		Return lQuantityCalculations.OnMaterialMove(aParameters.Materials, aParameters.Formulations)
	End Function

	''' <summary>
	''' Reads every version of the preferred attribute and keeps the description of the highest
	''' VERSION; for example, versions 1, 3 and 2 give version 3. Returns an empty string when
	''' nothing matches.
	''' </summary>
	Public Function GetAttributeDescription() As String Implements IFormulationBuilder.GetAttributeDescription
		Dim lAttributes = (From lAu In Session.Context.RndvAu
		 Where lAu.AU = AttributePref
		 Select lAu).ToList()

		Dim lDesc As String
		If lAttributes.Any Then
			' The strict comparison means that with two equal highest versions the later one in
			' the list wins.
			lDesc = lAttributes.Aggregate(Function(au1 As RndvAu, au2 As RndvAu) If(au1.VERSION > au2.VERSION, au1, au2)).DESCRIPTION
		Else
			lDesc = String.Empty
		End If
		Return lDesc
	End Function

	Public Function GetFormulationBuilderMaterialUniqueID() As Decimal Implements IFormulationBuilder.GetFormulationBuilderMaterialUniqueID
		Return SequenceGenerator.GetSequence(ROW_SEQ_NAME)
	End Function

	Public Function GetFormulationBuilderFormulationUniqueID() As Decimal Implements IFormulationBuilder.GetFormulationBuilderFormulationUniqueID
		Return SequenceGenerator.GetSequence(Of RndvFbSheetColumn)()
	End Function

	''' <summary>
	''' Id 0 means a new sheet: its id is drawn from the sheet sequence, but nothing is stored until
	''' Save. It gets one column with relative quantity 100 and rescaled quantity 0. Any other id is
	''' read through GetFormulationBuilder, which throws when the sheet does not exist.
	''' </summary>
	Public Function LoadFormulationBuilder(aSheetId As Decimal) As FormulationBuilderDTO Implements IFormulationBuilder.LoadFormulationBuilder
		Dim lResult As New FormulationBuilderDTO

		If (aSheetId = 0) Then
			aSheetId = SequenceGenerator.GetSequence(Of RndvFbSheet)()
			lResult.Id = aSheetId
			lResult.Formulations = New List(Of FormulationBuilderColumnDTO)
			lResult.CreatedOn = TimeZone.ClientTimeZoneNow()
			lResult.Materials = New List(Of FormulationBuilderRowDTO)

			lResult.Formulations.Add(New FormulationBuilderColumnDTO() With {
				.Id = GetFormulationBuilderFormulationUniqueID(),
				.MaterialUniqueId = FormulationMaterials.GetFormulationMaterialUniqueID(),
				.SheetId = aSheetId,
				.RescaledQuantity = Header_Quantity,
				.RelativeQuantity = 100,
				.Order = 0,
				.ShortDescription = String.Empty
				})
		Else
			lResult = GetFormulationBuilder(aSheetId)
		End If

		Return lResult
	End Function

	''' <summary>
	''' Appends a new column for the request to the caller's aFormulations list and rebuilds the
	''' request's stored materials as rows in tree order. Only the new, last column gets stored
	''' quantities. Other columns get fresh cell ids and empty values. CellsIds are pre-allocated
	''' ids the caller can use for the new column's cells in rows it already holds.
	''' </summary>
	Public Function LoadFormulaWorkbench(aRequest As Decimal, aCells As Integer, aFormulations As List(Of FormulationBuilderColumnDTO)) As FormulationBuilderLoadResultDTO Implements IFormulationBuilder.LoadFormulaWorkbench

		Dim lResult As New FormulationBuilderLoadResultDTO
		Dim lFormulationId As Decimal = GetFormulationBuilderFormulationUniqueID()

		If aCells > 0 Then
			lResult.CellsIds = FormulationMaterials.GetFormulationMaterialUniqueIDs(aCells)
		End If

		Dim lFwLoaded = (From x In Session.Context.RndvFmMat
		 Where x.RQ = aRequest
		 Select x).ToList()

		Dim lListMaterials = lFwLoaded.Select(Function(x) FormulationBuilderMapper.Map(x)).ToList()

		' The root is the level 0 row; it is also the start of the hierarchy walk, so a request
		' without one cannot be loaded.
		Dim lRoot = lListMaterials.FirstOrDefault(Function(x) x.Level = 0)
		If lRoot Is Nothing Then
			Throw New Common.Exceptions.BusinessException(String.Format("Formula Workbench with Request Id {0} doesn't have a root.", aRequest))
		End If
		' The column must be in the list before the hierarchy is built, because every row then
		' gets one cell per column, with this column last.
		aFormulations.Add(New FormulationBuilderColumnDTO() With {
											.Id = lFormulationId,
											.RQ = aRequest
											})
		Dim lResultMaterialsList As New List(Of FormulationBuilderRowDTO)
		BuildFormulaWorkbenchHierarchy(0, lListMaterials, lFwLoaded, aFormulations, lRoot, lResultMaterialsList)

		LoadAllData(lResultMaterialsList)

		If lResultMaterialsList.Count > 0 Then
			Dim lRequestQuantityCalculations As New FormulationBuilderQuantityCalculations(Session)
			' Count minus one is the index of the column just appended; for example, with two
			' existing columns prices are calculated for cell 2.
			lRequestQuantityCalculations.CalculatePrices(lListMaterials, lResultMaterialsList.First().Cells.Count - 1, Nothing)
		End If

		lResult.RQ = aRequest
		lResult.Materials = lResultMaterialsList
		lResult.FormulationId = lFormulationId
		' The root's last cell reuses the root's stored UNIQUE_ID, so this returns the request's
		' header material id.
		lResult.FormulationMaterialUniqueId = lRoot.Cells.Last().MaterialUniqueId

		Return lResult
	End Function

	''' <summary>
	''' Overwrites the caller's explosion date, unit and development flag before exploding. In
	''' specification mode it also appends a new column. Explosion rows are appended both to
	''' aMaterials and to the result. The quantity recalculation then works on only the new rows in
	''' specification mode, or on the caller's full list otherwise.
	''' </summary>
	Public Function LoadMaterialWithBOM(aExplosionParameters As BillOfMaterialExplosionParametersDTO, aMaterials As List(Of FormulationBuilderRowDTO), aParentId As Decimal?, aParentLvl As Decimal, aFormulations As List(Of FormulationBuilderColumnDTO), aIsLoadAsSpec As Boolean, aCells As Integer) As FormulationBuilderLoadResultDTO Implements IFormulationBuilder.LoadMaterialWithBOM
		aExplosionParameters.ExplosionDate = CType(DateTime.Now, DateTimeOffset?)
		aExplosionParameters.Unit = Nothing
		aExplosionParameters.IsDevelopment = "1"

		Dim lResult As New FormulationBuilderLoadResultDTO

		' Ids for cells that existing rows need in the new column; only requested in specification
		' mode because only then is a column added.
		If aIsLoadAsSpec AndAlso aCells > 0 Then
			lResult.CellsIds = FormulationMaterials.GetFormulationMaterialUniqueIDs(aCells)
		End If

		If aIsLoadAsSpec Then
			Dim lFormulationId As Decimal
			Dim lFormulationMaterialUniqueId As Decimal
			lFormulationId = GetFormulationBuilderFormulationUniqueID()
			lFormulationMaterialUniqueId = FormulationMaterials.GetFormulationMaterialUniqueID()
			lResult.FormulationId = lFormulationId
			lResult.FormulationMaterialUniqueId = lFormulationMaterialUniqueId
			aFormulations.Add(New FormulationBuilderColumnDTO() With {
													.Id = lFormulationId,
													.MaterialUniqueId = lFormulationMaterialUniqueId,
													.RQ = Header_Quantity,
													.ShortDescription = String.Empty
													})
		End If

		' Throws through BuildSpecificationHierarchyList when the explosion reports an error or
		' returns no component version.
		Dim lExplosionResult = BillOfMaterialExplosion.Explode(aExplosionParameters, New Formulation.FwbQuantityCalculationStrategy(Session), False)
		Dim lResultMaterialsList As New List(Of FormulationBuilderRowDTO)

		BuildSpecificationHierarchyList(lExplosionResult, aParentId, aParentLvl, aFormulations, aIsLoadAsSpec, aMaterials, lResultMaterialsList)
		LoadAllData(lResultMaterialsList)

		If lResultMaterialsList.Count > 0 Then
			' The first result row is the explosion root, because BuildSpecificationHierarchyList
			' adds each parent before its children.
			Dim lRoot = lResultMaterialsList.First()
			If aIsLoadAsSpec Then
				' In specification mode the root's cell in the new column is the header of that
				' formulation, so it starts at 100 percent relative and zero rescaled.
				With lRoot.Cells.Last()
					.RelativeQuantity = 100
					.RescaledQuantity = Header_Quantity
				End With
			End If
			Dim lRequestQuantityCalculations As New FormulationBuilderQuantityCalculations(Session)
			lRequestQuantityCalculations.OnMaterialAdd(If(aIsLoadAsSpec, lResultMaterialsList, aMaterials), lRoot.id, aFormulations, aIsLoadAsSpec)
		End If

		lResult.Materials = lResultMaterialsList
		Return lResult
	End Function

	''' <summary>
	''' Adds one row without children. Its level is the parent's level plus one; for example, a
	''' parent at level 2 gives 3. Without a parent the level is 0 in specification mode and 1
	''' otherwise. No explosion item is passed, so cells get no quantities from PopulateCells. They
	''' are then set explicitly below, and no quantity recalculation is triggered here.
	''' </summary>
	Public Function LoadMaterialWithoutBOM(aParent As FormulationBuilderRowDTO, aMaterial As FormulationBuilderRowDTO, aFormulations As List(Of FormulationBuilderColumnDTO), aIsLoadAsSpec As Boolean, aCells As Integer) As FormulationBuilderLoadResultDTO Implements IFormulationBuilder.LoadMaterialWithoutBOM
		Dim lResult As New FormulationBuilderLoadResultDTO

		If aIsLoadAsSpec AndAlso aCells > 0 Then
			lResult.CellsIds = FormulationMaterials.GetFormulationMaterialUniqueIDs(aCells)
		End If

		aMaterial.id = GetFormulationBuilderMaterialUniqueID()
		aMaterial.parentId = If(aParent IsNot Nothing, CType(aParent.id, Decimal?), Nothing)
		aMaterial.Level = If(aParent IsNot Nothing, aParent.Level + 1, If(aIsLoadAsSpec, 0, 1))
		aMaterial.hasChildren = False

		If aIsLoadAsSpec Then
			Dim lFormulationId As Decimal
			Dim lFormulationMaterialUniqueId As Decimal
			lFormulationId = GetFormulationBuilderFormulationUniqueID()
			lFormulationMaterialUniqueId = FormulationMaterials.GetFormulationMaterialUniqueID()
			lResult.FormulationId = lFormulationId
			lResult.FormulationMaterialUniqueId = lFormulationMaterialUniqueId
			aFormulations.Add(New FormulationBuilderColumnDTO() With {
													.Id = lFormulationId,
													.MaterialUniqueId = lFormulationMaterialUniqueId,
													.RQ = Header_Quantity,
													.ShortDescription = String.Empty
													})
		End If

		Dim lResultList As New List(Of FormulationBuilderRowDTO) From {aMaterial}
		' With no parent the list holds a single Nothing entry, but PopulateCells only searches it
		' when a parent id is given, so top-level cells take their parent ids from the column
		' headers.
		PopulateCells(aMaterial.parentId, aMaterial, Nothing, New List(Of FormulationBuilderRowDTO) From {aParent}, aFormulations, aIsLoadAsSpec)
		LoadAllData(lResultList)

		Dim lRoot = lResultList.First()
		If aIsLoadAsSpec Then
			With lRoot.Cells.Last()
				.RelativeQuantity = 100
				.RescaledQuantity = Header_Quantity
			End With
		Else
			' Outside specification mode, every cell of the new row starts at zero in all three
			' quantities.
			For Each lCell In lRoot.Cells
				lCell.Quantity = Header_Quantity
				lCell.RelativeQuantity = Header_Quantity
				lCell.RescaledQuantity = Header_Quantity
			Next
		End If

		lResult.Materials = lResultList

		Return lResult
	End Function

	''' <summary>
	''' Order matters: MapPrices reads the Prices collection of each row, so it must run after
	''' LoadPrices.
	''' </summary>
	Public Sub LoadAllData(aRows As List(Of FormulationBuilderRowDTO))
		LoadAttributes(aRows)
		LoadPrices(aRows)
		MapPrices(aRows)
	End Sub

	''' <summary>
	''' Copies only the first price of a row into every cell of that row; for example, a first price
	''' of 4.2 sets all cells to 4.2. A null or zero first price leaves the cells unchanged, even if
	''' later prices are non-zero.
	''' </summary>
	Public Sub MapPrices(aRows As List(Of FormulationBuilderRowDTO))
		For Each lRow In aRows
			If lRow.Prices.Count > 0 Then
				Dim lPrice = lRow.Prices.First()
				If lPrice.Price.HasValue Then
					If lPrice.Price.Value <> 0 Then
						For Each lCell In lRow.Cells
							lCell.Price = lPrice.Price.Value
						Next
					End If
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Builds a new column that is not yet stored, with relative quantity 100 and zero rescaled
	''' quantity; Order keeps its default. CellsIds gives ids for the cells that existing rows need
	''' in it.
	''' </summary>
	Public Function GetNewFormulationColumn(aSheetId As Decimal, aCells As Integer) As NewFormulationResultDTO Implements IFormulationBuilder.GetNewFormulationColumn
		Dim lResult As New NewFormulationResultDTO
		lResult.Formulation = New FormulationBuilderColumnDTO() With
			{
				.SheetId = aSheetId,
				.Id = GetFormulationBuilderFormulationUniqueID(),
				.MaterialUniqueId = FormulationMaterials.GetFormulationMaterialUniqueID(),
				.ShortDescription = String.Empty,
				.RescaledQuantity = Header_Quantity,
				.RelativeQuantity = 100
			}
		If aCells > 0 Then
			lResult.CellsIds = FormulationMaterials.GetFormulationMaterialUniqueIDs(aCells)
		End If
		Return lResult
	End Function

	''' <summary>
	''' Provides "paging" functionality and filtering for formulation builder sheets.
	''' </summary>
	''' <param name="aFilter">Filter for formulation (short) description of the columns.</param>
	''' <param name="aTake">Maximum number of entities that should be returned.</param>
	''' <param name="aSkip">Entities that should be skipped before retrieving. For example, if 'aSkip'=0 the first(most recent) sheet will be loaded, if 'aSkip'=1 the next(second) sheet will be loaded.</param>
	''' <returns>Amount of entities and requested entities.</returns>
	Function GetFormulationBuilderSheets(aFilter As String, aTake As Integer, aSkip As Integer) As FormulationBuilderData Implements IFormulationBuilder.GetFormulationBuilderSheets

		' A null or empty filter becomes an empty string, which every Contains call matches, so
		' all sheets are returned.
		Dim lFilter = If(String.IsNullOrEmpty(aFilter), "", aFilter).ToLower()
		'Order by descending first, then apply the contains filter, paging is done on the filtered result.
		Dim lFilteredSheets = (From i In Session.Context.RndvFbSheet
										 Order By i.CREATED_ON Descending).Select(RnD.BusinessLayer.EF.Common.CustomMapper.RndvFbSheet_Dto).
										 Where(Function(x) x.ShortDescription.ToLower().Contains(lFilter) OrElse x.Description.ToLower().Contains(lFilter))
		' The query is still deferred here: Skip and Take run one query for the page, and Count
		' runs a second one on the whole filtered set. For example, with 25 matches, skip 20 and
		' take 10, five sheets come back with count 25.
		Dim lFormulationBuilderSheets = lFilteredSheets.Skip(aSkip).Take(aTake).ToList()
		Return New FormulationBuilderData With {
				.sheets = lFormulationBuilderSheets,
				.count = lFilteredSheets.Count()
		}

	End Function

	Function Save(aBuilderSaveData As FormulationBuilderSaveDTO) As FormulationBuilderSaveResult Implements IFormulationBuilder.Save
		Dim lResult = New FormulationBuilderSaveResult
		' Each tuple holds a column id, its newly created request id and the request's short
		' description.
		lResult.RequestIds = CreateRequestsForBuilder(aBuilderSaveData)

		If lResult.RequestIds.Count > 0 Then
			For Each lRequest In lResult.RequestIds
				' Columns whose RQ was 0 or Nothing got a request, so after this loop every column
				' has an RQ value, which the .Value reads below depend on.
				aBuilderSaveData.Formulations.First(Function(x) x.Id = lRequest.Item1).RQ = lRequest.Item2
			Next
		End If

		' A sheet id not found in the database is treated as a new sheet, which adds the sheet and
		' all its columns; otherwise the stored columns are reconciled.
		Dim lBuildSheet As RndvFbSheet = Session.Context.RndvFbSheet.FindFast(Session.Context, aBuilderSaveData.Id)
		If lBuildSheet Is Nothing Then
			lBuildSheet = AddBuilderSheet(aBuilderSaveData)
		Else
			UpdateBuilderSheet(aBuilderSaveData, lBuildSheet)
		End If

		Dim lFormulationsCount As Integer = aBuilderSaveData.Formulations.Count
		' Filled concurrently by the tasks with request id and the unique ids they added; later
		' turned into the event's affected properties.
		Dim lCopyFormulations As New ConcurrentDictionary(Of Decimal, List(Of Decimal))
		Dim lFactory As New TaskFactory()
		Dim lSaveTasks(lFormulationsCount - 1) As Task(Of FormulaWorkbenchSaveResult)

		'Sort lists so higher level materials are loaded first, so they can be the parents of lower level entities
		aBuilderSaveData.Data.Added.Sort(Function(x, y) x.Level.CompareTo(y.Level))
		' These sorts change the caller's lists in place and finish before any task starts, so
		' every task sees the same order.
		aBuilderSaveData.Data.Updated.Sort(Function(x, y) x.Level.CompareTo(y.Level))
		aBuilderSaveData.Data.Deleted.Sort(Function(x, y) x.Level.CompareTo(y.Level))

		' ConcurrentBag does not keep insertion order; the counter stored in each OrderedSession
		' is what records the column position.
		Dim lSessions = New ConcurrentBag(Of RnD.BusinessLayer.EF.OrderedSession)()
		For lFormulationCounter As Integer = 0 To lFormulationsCount - 1
			' Each column gets its own read-write session built from this session's connection,
			' time zone, cache and licenses, so the tasks do not share one context.
			Dim lFormulationSession = RnD.BusinessLayer.EF.Factory.SessionFactoryLocator.Factory.Create(Session.ConnectionName, Common.Enums.DatabaseAccessMode.ReadWrite, Session.TimeZoneId, Session.Cache, Session.Licenses, Session, Nothing, False, True)
			' Throws if the column still has no request, which the request creation above rules
			' out.
			Dim lRq = aBuilderSaveData.Formulations(lFormulationCounter).RQ.Value
			Dim lFwLoaded As List(Of RndvFmMat)
			'Load all Formula Workbench materials to check if the material already exists in DB in order to update it
			lFwLoaded = (From lMaterial In lFormulationSession.Context.RndvFmMat
						 Where lMaterial.RQ = lRq Select lMaterial).ToList()

			lSessions.Add(New RnD.BusinessLayer.EF.OrderedSession(lFormulationCounter, lFormulationSession, lFormulationSession.CustomizationObjectFactory))

			' VB lambdas share the For loop variable across iterations, so each task captures its
			' own copy of the index.
			Dim lTmp = lFormulationCounter
			' The task builds a new FormulationBuilder on the column's session, so its lazy
			' helpers and tracked changes stay in that session. The only state shared between
			' tasks is the read-only save data and the concurrent dictionary.
			lSaveTasks(lFormulationCounter) = lFactory.StartNew(Function()
																	Dim lFormulationBuilder As New FormulationBuilder(lFormulationSession)
																	Return lFormulationBuilder.SaveFormulaWorkbench(aBuilderSaveData, lFwLoaded, lTmp, lCopyFormulations)
																End Function)
		Next

		' SaveFormulaWorkbench catches its own exceptions and returns them, so tasks finish with
		' Ok set to False rather than faulting, and WaitAll does not throw for save errors.
		System.Threading.Tasks.Task.WaitAll(lSaveTasks)

		' If any column failed, every failure is logged and the method throws before any
		' per-column session is saved.
		If lSaveTasks.Any(Function(x) Not x.Result.Ok) Then
			For Each lErrorTask In lSaveTasks.Where(Function(x) Not x.Result.Ok).ToList()
				Log.Error(lErrorTask.Result.Exception)
			Next
			Throw New Common.Exceptions.BusinessException("Formulation Builder save failed!")
		End If

		' Changes reach the database only here, after all columns were prepared without errors.
		For Each lOrderedSession As RnD.BusinessLayer.EF.OrderedSession In lSessions
			lOrderedSession.SaveChanges("FormulationBuilderSave", False, False)
			lOrderedSession.CleanUp(False)
		Next

		' One pair per added unique id, keyed by request id; for example, request 500 with ids 7
		' and 9 gives ("500", 7) and ("500", 9). A request that added nothing still gets one pair
		' with value 0.
		Dim lAffectedProperties As New List(Of CustomKeyValuePair(Of String, Object))
		For Each lDataSets As KeyValuePair(Of Decimal, List(Of Decimal)) In lCopyFormulations
			If lDataSets.Value.Count > 0 Then
				For Each lData In lDataSets.Value
					lAffectedProperties.Add(New CustomKeyValuePair(Of String, Object)(lDataSets.Key.ToString(), lData))
				Next
			Else
				lAffectedProperties.Add(New CustomKeyValuePair(Of String, Object)(lDataSets.Key.ToString(), 0D))
			End If
		Next

		' A single event is recorded against the sheet id, carrying every column's added ids.
		InsertEvent(New List(Of Common.Model.PrimaryKey), Common.Enums.ObjectType.FormulationBuilder, lBuildSheet.SH, Common.Enums.EventType.LoadFwbAddedToBuilder, lAffectedProperties.ToArray())

		lResult.Ok = True
		Return lResult
	End Function

	''' <summary>
	''' Runs on the column's own session and handles the header first, then added, updated and
	''' deleted rows, all for cell index aIndex. Any exception stops the sequence and is returned in
	''' the result. On success, the column's added ids are stored under its request id; TryAdd keeps
	''' the first entry if two columns share a request.
	''' </summary>
	Public Function SaveFormulaWorkbench(aBuilderSaveData As FormulationBuilderSaveDTO, aDbMaterials As List(Of RndvFmMat), aIndex As Integer, aToLoadData As ConcurrentDictionary(Of Decimal, List(Of Decimal))) As FormulaWorkbenchSaveResult Implements IFormulationBuilder.SaveFormulaWorkbench
		Dim lResult = New FormulaWorkbenchSaveResult
		Dim lFormulation = aBuilderSaveData.Formulations(aIndex)
		Dim lToLoadData As New List(Of Decimal)

		Try
			SaveHeaderMaterials(lFormulation, aDbMaterials, lToLoadData)
			SaveAddedEntities(aDbMaterials, aBuilderSaveData, lFormulation, aIndex, lToLoadData)
			SaveUpdatedEntities(aDbMaterials, aBuilderSaveData, lFormulation, aIndex, lToLoadData)
			SaveDestroyedEntities(aDbMaterials, aBuilderSaveData, lFormulation, aIndex)
		Catch ex As Exception
			lResult.Exception = ex
			Return lResult
		End Try
		aToLoadData.TryAdd(lFormulation.RQ.GetValueOrDefault(), lToLoadData)

		lResult.Ok = True
		Return lResult
	End Function

	''' <summary>
	''' The header row of a request is the stored material whose UNIQUE_ID equals the column's
	''' MaterialUniqueId.
	''' </summary>
	Private Sub SaveHeaderMaterials(aFormulation As FormulationBuilderColumnDTO, aDbMaterials As List(Of RndvFmMat), aToLoadData As List(Of Decimal))
		Dim lHeaderMaterial = aDbMaterials.FirstOrDefault(Function(x) x.UNIQUE_ID = aFormulation.MaterialUniqueId)
		If lHeaderMaterial Is Nothing Then
			AddHeaderMaterialToDb(aFormulation, aToLoadData)
		Else
			UpdateHeaderMaterial(lHeaderMaterial, aFormulation)
		End If
	End Sub

	''' <summary>
	''' Finds columns without a request (RQ 0 or Nothing), creates one request for each with the
	''' preferred request type, and sets the request description to the column's short description.
	''' Any failure is rethrown as a business exception naming the request creation. The preference
	''' is read only when at least one column needs a request.
	''' </summary>
	Private Function CreateRequestsForBuilder(aBuilderSaveData As FormulationBuilderSaveDTO) As List(Of Tuple(Of Decimal, Decimal, String))
		Dim lResult = New List(Of Tuple(Of Decimal, Decimal, String))
		Dim lColumnsWithoutRequest = From x As FormulationBuilderColumnDTO In aBuilderSaveData.Formulations
									 Where x.RQ.GetValueOrDefault() = 0
									 Select x.Id, Description = x.ShortDescription

		Dim lColumnsWithoutRequestL = lColumnsWithoutRequest.ToList()
		If lColumnsWithoutRequestL.Count > 0 Then
			Dim lReq = GetRequestTypePreference()
			Dim lCount = lColumnsWithoutRequestL.Count - 1
			For lIndex As Integer = 0 To lCount
				Try
					Dim lColumnMapping = lColumnsWithoutRequestL(lIndex)
					Dim lRequest = Request.CreateRequest(lReq.RT, lReq.VERSION, RqCreateSc.Explore, Nothing, Nothing, Nothing, "")
					' The new request must already be tracked in the context's local set, which is
					' where the description is written; First throws otherwise.
					Session.Context.RndvRq.Local.First(Function(x) x.RQ = lRequest.ID.Value).DESCRIPTION = lColumnMapping.Description
					lResult.Add(New Tuple(Of Decimal, Decimal, String)(lColumnMapping.Id, lRequest.ID.GetValueOrDefault(), lRequest.ShortDescription))
				Catch ex As Exception
					Throw New Common.Exceptions.BusinessException("Creation of new request for builder failed", ex)
				End Try
			Next
		End If

		Return lResult
	End Function

	''' <summary>
	''' Reads the fbExp preference as a request type id. A missing or non-numeric value fails
	''' TryParse and throws. The type must exist, be active and have the formula workbench flag set,
	''' or a business exception explains which rule failed.
	''' </summary>
	Private Function GetRequestTypePreference() As RndvRt
		Dim lRtString As String = Session.Context.RndvPref.Where(Function(pf) pf.PREF_NAME = "fbExp").Select(Function(pf) pf.PREF_VALUE).FirstOrDefault()
		Dim lRtValue As Decimal
		If Not Decimal.TryParse(lRtString, lRtValue) Then
			Throw New Common.Exceptions.BusinessException("Preference value does not exist!")
		End If
		Dim lType = Session.Context.RndvRt.Where(Function(rt) rt.RT = lRtValue AndAlso rt.ACTIVE = NullableBool.Yes).FirstOrDefault()
		If lType Is Nothing Then
			Throw New Common.Exceptions.BusinessException("No Request Type exist with preference value:" & lRtString)
		End If
		If Not lType.HAS_FORMULAWORKBENCH = NullableBool.Yes Then
			Throw New Common.Exceptions.BusinessException("The Request Type set as preference for export does not have the flag HAS_FORMULAWORKBENCH set to True!")
		End If
		Return lType
	End Function

	''' <summary>
	''' A new sheet takes every incoming column as new; nothing is compared with stored columns.
	''' </summary>
	Private Function AddBuilderSheet(aFormulationBuilderSaveData As FormulationBuilderSaveDTO) As RndvFbSheet
		Dim lRndvFbSheet = AddSheet(aFormulationBuilderSaveData)

		For Each lFormulation In aFormulationBuilderSaveData.Formulations
			AddFormulation(lFormulation)
		Next

		Return lRndvFbSheet
	End Function

	Private Function AddSheet(aFormulationBuilderSaveData As FormulationBuilderSaveDTO) As RndvFbSheet
		Dim lRndvFbSheet = New RndvFbSheet
		lRndvFbSheet.SH = aFormulationBuilderSaveData.Id
		lRndvFbSheet.CREATED_ON = TimeZone.ClientTimeZoneNow()
		lRndvFbSheet.DESCRIPTION = aFormulationBuilderSaveData.Description
		lRndvFbSheet.SHORT_DESC = aFormulationBuilderSaveData.ShortDescription

		Session.Context.RndvFbSheet.AddFast(Session.Context, lRndvFbSheet)

		Return lRndvFbSheet
	End Function

	Private Sub AddFormulation(aFormulation As FormulationBuilderColumnDTO)
		Dim lRndvFbSheetColumn = New RndvFbSheetColumn
		' The sheet key comes from the column's own SheetId, not from the save data's Id.
		lRndvFbSheetColumn.SH = aFormulation.SheetId
		lRndvFbSheetColumn.FM = aFormulation.Id
		lRndvFbSheetColumn.COL = aFormulation.Order
		lRndvFbSheetColumn.SHORT_DESCRIPTION = aFormulation.ShortDescription
		' By this point every column has a request, so the default 0 is not stored in practice.
		lRndvFbSheetColumn.RQ = aFormulation.RQ.GetValueOrDefault()
		lRndvFbSheetColumn.MAT_UNIQUE_ID = aFormulation.MaterialUniqueId

		Session.Context.RndvFbSheetColumn.AddFast(Session.Context, lRndvFbSheetColumn)
	End Sub

	Private Sub UpdateBuilderSheet(aFormulationBuilderSaveData As FormulationBuilderSaveDTO, aSheet As RndvFbSheet)
		aSheet.DESCRIPTION = aFormulationBuilderSaveData.Description
		aSheet.SHORT_DESC = aFormulationBuilderSaveData.ShortDescription
		Dim lFormulations = aSheet.RndvFbSheetColumn.ToList()
		UpdateFormulations(aFormulationBuilderSaveData.Formulations, lFormulations)
	End Sub


	''' <summary>
	''' Reconciles incoming columns with stored ones by FM id: matched columns are updated and
	''' removed from aDbFormulations, unmatched incoming columns are added, and stored columns left
	''' over are deleted. For example, stored 1, 2, 3 and incoming 2, 4 update 2, add 4 and delete 1
	''' and 3.
	''' </summary>
	Private Sub UpdateFormulations(aFormulations As List(Of FormulationBuilderColumnDTO), aDbFormulations As List(Of RndvFbSheetColumn))
		For Each lFormulation In aFormulations
			Dim lRndvFbSheetColumn = aDbFormulations.FirstOrDefault(Function(x) x.FM = lFormulation.Id)
			If lRndvFbSheetColumn Is Nothing Then
				AddFormulation(lFormulation)
			Else
				lRndvFbSheetColumn.SHORT_DESCRIPTION = lFormulation.ShortDescription
				lRndvFbSheetColumn.COL = lFormulation.Order
				lRndvFbSheetColumn.RQ = lFormulation.RQ.GetValueOrDefault()
				lRndvFbSheetColumn.MAT_UNIQUE_ID = lFormulation.MaterialUniqueId
				'handled, so it is not deleted
				aDbFormulations.Remove(lRndvFbSheetColumn)
			End If
		Next
		RemoveFormulations(aDbFormulations)
	End Sub

	Private Sub RemoveFormulations(aFormulations As List(Of RndvFbSheetColumn))
		For Each lFormulation In aFormulations
			Session.Context.RndvFbSheetColumn.RemoveFast(Session.Context, lFormulation)
		Next
	End Sub

	''' <summary>
	''' Walks the added rows in level order. A cell with a rescaled quantity is stored, by update
	''' when the unique id exists already or by insert otherwise. A cell without one means the row
	''' is absent in this column: a stored row is removed with its subtree, and in both cases its
	''' descendants' ids go into lResultMaterials so later iterations skip them. Rows with id 0 are
	''' ignored.
	''' </summary>
	Private Sub SaveAddedEntities(aDbMaterials As List(Of RndvFmMat), aBuilderSaveData As FormulationBuilderSaveDTO, aFormulation As FormulationBuilderColumnDTO, aIndex As Integer, aToLoadData As List(Of Decimal))
		Dim lMaterials = aBuilderSaveData.Data.Added
		Dim lResultMaterials As New List(Of Decimal)

		For Each lMaterial In lMaterials
			If lMaterial.id <> 0 Then 'add actions
				' Each row carries one cell per column in column order, so aIndex selects this
				' column's cell.
				Dim lCurrentCell = lMaterial.Cells(aIndex)
				Dim lDbMaterial = aDbMaterials.FirstOrDefault(Function(x) x.UNIQUE_ID = lCurrentCell.MaterialUniqueId)
				If Not lResultMaterials.Contains(lCurrentCell.MaterialUniqueId) Then
					If lCurrentCell.RescaledQuantity IsNot Nothing Then
						If lDbMaterial IsNot Nothing Then
							UpdateMaterial(lDbMaterial, lMaterial, lCurrentCell)
						Else
							AddMaterialToDb(lMaterial, aFormulation.RQ.GetValueOrDefault(), aIndex, aToLoadData)
						End If
					Else
						If lDbMaterial IsNot Nothing Then
							RemoveMaterial(lDbMaterial, aDbMaterials, lMaterials, aFormulation, lCurrentCell, aIndex, lResultMaterials)
						Else
							GetChildrenIds(lMaterials, aIndex, lCurrentCell.MaterialUniqueId, lResultMaterials)
						End If
					End If
				End If
			End If
		Next

	End Sub

	''' <summary>
	''' Like SaveAddedEntities, but the stored lookup also requires the column's request. An updated
	''' row that is not yet stored but has a quantity is inserted together with its stored-or-new
	''' descendants from the Updated list. Those descendants are then marked, because inserted rows
	''' are not added to aDbMaterials and would otherwise be inserted a second time when the loop
	''' reaches them.
	''' </summary>
	Private Sub SaveUpdatedEntities(aDbMaterials As List(Of RndvFmMat), aBuilderSaveData As FormulationBuilderSaveDTO, aFormulation As FormulationBuilderColumnDTO, aIndex As Integer, aToLoadData As List(Of Decimal))
		Dim lMaterials = aBuilderSaveData.Data.Updated
		Dim lResultMaterials As New List(Of Decimal)

		For Each lMaterial In lMaterials
			If lMaterial.id <> 0 Then 'get all update actions
				Dim lCurrentCell = lMaterial.Cells(aIndex)
				If Not lResultMaterials.Contains(lCurrentCell.MaterialUniqueId) Then
					Dim lHeaderMat = aFormulation
					Dim lDbMaterial = aDbMaterials.FirstOrDefault(Function(x) x.RQ = lHeaderMat.RQ.Value AndAlso x.UNIQUE_ID = lCurrentCell.MaterialUniqueId)
					If lDbMaterial IsNot Nothing Then
						If lCurrentCell.RescaledQuantity IsNot Nothing Then
							UpdateMaterial(lDbMaterial, lMaterial, lCurrentCell)
						Else
							RemoveMaterial(lDbMaterial, aDbMaterials, lMaterials, lHeaderMat, lCurrentCell, aIndex, lResultMaterials)
						End If
					Else
						'not in db, check if update has message for adding
						If lCurrentCell.RescaledQuantity IsNot Nothing Then
							AddMaterialToDb(lMaterial, aFormulation.RQ.GetValueOrDefault(), aIndex, aToLoadData)
							AddChildrenToDb(aDbMaterials, lMaterials, aFormulation.RQ.GetValueOrDefault(), aIndex, lCurrentCell.MaterialUniqueId, aToLoadData)
							'mark children for rollup
							GetChildrenIds(lMaterials, aIndex, lCurrentCell.MaterialUniqueId, lResultMaterials)
						End If
					End If
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Null quantities are stored as 0; the parent is the cell's column-specific parent id, not the
	''' row's parentId.
	''' </summary>
	Private Sub UpdateMaterial(aDbMaterial As RndvFmMat, aMaterial As FormulationBuilderRowDTO, aCell As FormulationBuilderRowCellDTO)
		aDbMaterial.ORDER = aMaterial.Order
		aDbMaterial.PARENT = aCell.ParentUniqueId
		aDbMaterial.LEVEL = aMaterial.Level
		aDbMaterial.MATERIAL_VALUE = aMaterial.MaterialValue
		aDbMaterial.DESCRIPTION = aMaterial.Description
		aDbMaterial.QUANTITY = aCell.Quantity.GetValueOrDefault()
		aDbMaterial.ROLLEDUP_QTY = aCell.RolledupQuantity.GetValueOrDefault()
		aDbMaterial.RELATIVE_QTY = aCell.RelativeQuantity.GetValueOrDefault()
		aDbMaterial.RESCALED_QTY = aCell.RescaledQuantity.GetValueOrDefault()
		aDbMaterial.SP = aMaterial.SP
		aDbMaterial.SP_VERSION = aMaterial.SP_Version
	End Sub

	''' <summary>
	''' Depth-first over aMaterials only. A child without a rescaled quantity is skipped together
	''' with its whole subtree, since recursion happens only inside the quantity check.
	''' </summary>
	Private Sub AddChildrenToDb(aDbMaterials As List(Of RndvFmMat), aMaterials As List(Of FormulationBuilderRowDTO), aRequest As Decimal, aCellIndex As Integer, aParentId As Decimal, aToLoadData As List(Of Decimal))
		Dim lChildren = (From lMaterial In aMaterials
						 Let lCell = lMaterial.Cells(aCellIndex)
						 Where lCell.ParentUniqueId = aParentId
						 Select lMaterial).ToList()

		For Each lMaterial In lChildren
			Dim lCell = lMaterial.Cells(aCellIndex)
			If lCell.RescaledQuantity IsNot Nothing Then
				Dim lDbEntity = aDbMaterials.FirstOrDefault(Function(x) x.UNIQUE_ID = lCell.MaterialUniqueId)
				If lDbEntity IsNot Nothing Then
					UpdateMaterial(lDbEntity, lMaterial, lCell)
				Else
					AddMaterialToDb(lMaterial, aRequest, aCellIndex, aToLoadData)
				End If
				AddChildrenToDb(aDbMaterials, aMaterials, aRequest, aCellIndex, lCell.MaterialUniqueId, aToLoadData)
			End If
		Next
	End Sub

	''' <summary>
	''' Writes the column's header material: level 0, parent 0, order 0, unit g, with QUANTITY taken
	''' from the rescaled quantity. Parent 0 is what GetFormulationBuilder uses to find a column's
	''' header. Throws when the column has no short description; a Nothing column is ignored.
	''' </summary>
	Private Sub AddHeaderMaterialToDb(aFormulationColumn As FormulationBuilderColumnDTO, aToLoadData As List(Of Decimal))
		If aFormulationColumn IsNot Nothing Then
			If String.IsNullOrEmpty(aFormulationColumn.ShortDescription) Then
				Throw New Common.Exceptions.BusinessException("Short Description not provided for saved formulation")
			End If

			Dim lRndvFmMat As New RndvFmMat
			lRndvFmMat.DESCRIPTION = aFormulationColumn.ShortDescription
			lRndvFmMat.LEVEL = 0
			lRndvFmMat.MATERIAL_VALUE = aFormulationColumn.ShortDescription
			lRndvFmMat.ORDER = 0
			lRndvFmMat.PARENT = 0
			lRndvFmMat.QUANTITY = aFormulationColumn.RescaledQuantity.GetValueOrDefault()
			lRndvFmMat.RELATIVE_QTY = aFormulationColumn.RelativeQuantity.GetValueOrDefault()
			lRndvFmMat.RESCALED_QTY = aFormulationColumn.RescaledQuantity.GetValueOrDefault()
			lRndvFmMat.ROLLEDUP_QTY = aFormulationColumn.RolledupQuantity.GetValueOrDefault()
			lRndvFmMat.RQ = aFormulationColumn.RQ.GetValueOrDefault()
			lRndvFmMat.SP = 0
			lRndvFmMat.SP_VERSION = 0
			lRndvFmMat.UNIQUE_ID = aFormulationColumn.MaterialUniqueId
			lRndvFmMat.UNIT = "g"

			Session.Context.RndvFmMat.AddFast(Session.Context, lRndvFmMat)
			aToLoadData.Add(aFormulationColumn.MaterialUniqueId)
		End If
	End Sub

	''' <summary>
	''' Only the description and quantities are refreshed; level, parent, material value and unit
	''' keep the values written when the header was added.
	''' </summary>
	Private Sub UpdateHeaderMaterial(aDbMaterial As RndvFmMat, aFormulationColumn As FormulationBuilderColumnDTO)
		aDbMaterial.DESCRIPTION = aFormulationColumn.ShortDescription
		aDbMaterial.QUANTITY = aFormulationColumn.RescaledQuantity.GetValueOrDefault()
		aDbMaterial.RELATIVE_QTY = aFormulationColumn.RelativeQuantity.GetValueOrDefault()
		aDbMaterial.RESCALED_QTY = aFormulationColumn.RescaledQuantity.GetValueOrDefault()
		aDbMaterial.ROLLEDUP_QTY = aFormulationColumn.RolledupQuantity.GetValueOrDefault()
	End Sub

	''' <summary>
	''' The added unique id is appended to aToLoadData, which ends up in the save event; the
	''' caller's aDbMaterials list is not updated.
	''' </summary>
	Private Sub AddMaterialToDb(aMaterial As FormulationBuilderRowDTO, aRequest As Decimal, aCellIndex As Integer, aToLoadData As List(Of Decimal))
		If aMaterial IsNot Nothing Then
			Dim lCell = aMaterial.Cells(aCellIndex)
			Dim lRndvFmMat As New RndvFmMat
			lRndvFmMat.DESCRIPTION = aMaterial.Description
			lRndvFmMat.LEVEL = aMaterial.Level
			lRndvFmMat.MATERIAL_VALUE = aMaterial.MaterialValue
			lRndvFmMat.ORDER = aMaterial.Order
			lRndvFmMat.PARENT = lCell.ParentUniqueId
			lRndvFmMat.UNIQUE_ID = lCell.MaterialUniqueId
			lRndvFmMat.QUANTITY = lCell.Quantity.GetValueOrDefault()
			lRndvFmMat.ROLLEDUP_QTY = lCell.RolledupQuantity.GetValueOrDefault()
			lRndvFmMat.RELATIVE_QTY = lCell.RelativeQuantity.GetValueOrDefault()
			lRndvFmMat.RESCALED_QTY = lCell.RescaledQuantity.GetValueOrDefault()
			lRndvFmMat.RQ = aRequest
			lRndvFmMat.SP = aMaterial.SP
			lRndvFmMat.SP_VERSION = aMaterial.SP_Version
			lRndvFmMat.UNIT = "g"

			Session.Context.RndvFmMat.AddFast(Session.Context, lRndvFmMat)
			aToLoadData.Add(lCell.MaterialUniqueId)
		End If
	End Sub

	''' <summary>
	''' Collects all descendant ids, not the parent itself, depth-first with siblings in reverse
	''' order. For example, parent P with children A and B, where B has child C, appends B, C, A.
	''' </summary>
	Private Sub GetChildrenIds(aMaterials As List(Of FormulationBuilderRowDTO), aCellIndex As Integer, aParentId As Decimal, aResults As List(Of Decimal))
		Dim lChildren = (From lMaterial In aMaterials
						 Let lCell = lMaterial.Cells(aCellIndex)
						 Where lCell.ParentUniqueId = aParentId
						 Select lCell.MaterialUniqueId).ToList()
		For lIndex = lChildren.Count - 1 To 0 Step -1
			aResults.Add(lChildren(lIndex))
			GetChildrenIds(aMaterials, aCellIndex, lChildren(lIndex), aResults)
		Next
	End Sub

	''' <summary>
	''' The row itself is marked for deletion, but it stays in aDbMaterials; only its stored
	''' descendants are taken out of that list. The banned ids keep later rows of the same loop from
	''' updating or inserting descendants that were just deleted.
	''' </summary>
	Private Sub RemoveMaterial(aDbMaterial As RndvFmMat, aDbMaterials As List(Of RndvFmMat), aHandledMaterials As List(Of FormulationBuilderRowDTO), aFormulation As FormulationBuilderColumnDTO, aCell As FormulationBuilderRowCellDTO, aCellIndex As Integer, aBannedMaterials As List(Of Decimal))
		Session.Context.RndvFmMat.RemoveFast(Session.Context, aDbMaterial) 'mark for deletion
		'session remove children
		FormulationMaterials.RemoveAllChildEntities(aDbMaterial)
		'local fw remove children
		RemoveChildrenFromDb(aDbMaterials, aFormulation.RQ.GetValueOrDefault(), aCell.MaterialUniqueId)
		'mark removed children except for foreign key violation
		GetChildrenIds(aHandledMaterials, aCellIndex, aCell.MaterialUniqueId, aBannedMaterials)
	End Sub

	Private Sub RemoveChildrenFromDb(aDbMaterials As List(Of RndvFmMat), aRequestId As Decimal, aParentId As Decimal)
		' ToList takes a snapshot because aDbMaterials is changed inside the loop; enumerating it
		' directly would throw.
		For Each lMaterial In aDbMaterials.Where(Function(x) x.RQ = aRequestId AndAlso x.PARENT = aParentId).ToList()
			Session.Context.RndvFmMat.RemoveFast(Session.Context, lMaterial) 'mark for deletion
			FormulationMaterials.RemoveAllChildEntities(lMaterial)
			aDbMaterials.Remove(lMaterial)
			RemoveChildrenFromDb(aDbMaterials, aRequestId, lMaterial.UNIQUE_ID)
		Next
	End Sub

	''' <summary>
	''' Removes stored rows for deleted grid rows in this column, matched by request and unique id.
	''' Rows not stored for this request are skipped without error.
	''' </summary>
	Private Sub SaveDestroyedEntities(aDbMaterials As List(Of RndvFmMat), aBuilderSaveData As FormulationBuilderSaveDTO, aFormulation As FormulationBuilderColumnDTO, aIndex As Integer)
		For Each lMaterial In aBuilderSaveData.Data.Deleted
			If lMaterial.id <> 0 Then
				Dim lCell = lMaterial.Cells(aIndex)
				Dim lDbEntity = aDbMaterials.FirstOrDefault(Function(x) x.RQ = aFormulation.RQ.Value AndAlso x.UNIQUE_ID = lCell.MaterialUniqueId)
				If lDbEntity IsNot Nothing Then
					'session remove children
					FormulationMaterials.RemoveAllChildEntities(lDbEntity)
					Session.Context.RndvFmMat.RemoveFast(Session.Context, lDbEntity) 'mark for deletion
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Prices are looked up as of today, unless the first row's specification is inactive, in which
	''' case its EFFECTIVE_FROM date is used. The single tuple is passed to BuildPrices unchanged.
	''' An empty list returns at once.
	''' </summary>
	Private Sub LoadPrices(ByVal aMaterials As List(Of FormulationBuilderRowDTO))
		If aMaterials.Count = 0 Then
			Exit Sub
		End If

		Dim lResults As New List(Of Tuple(Of Decimal, Decimal, Boolean))
		lResults.Add(New Tuple(Of Decimal, Decimal, Boolean)(1, 0, False))
		Dim lEffectiveDate As DateTimeOffset = DateTimeOffset.Now.Date
		Dim lRootMat = aMaterials(0)
		Dim lRootSp = Session.Context.RndvSp.FindFast(Session.Context, lRootMat.SP, lRootMat.SP_Version)
		If lRootSp IsNot Nothing Then
			If lRootSp.ACTIVE <> NullableBool.Yes Then
				lEffectiveDate = lRootSp.EFFECTIVE_FROM.Value.Date
			End If
		End If

		MaterialPrices.BuildPrices(aMaterials, lEffectiveDate, lResults)
	End Sub

	''' <summary>
	''' Only one attribute, the preferred one, is loaded; specification and version pairs are
	''' deduplicated first so each is queried once.
	''' </summary>
	Private Sub LoadAttributes(ByVal aRows As List(Of FormulationBuilderRowDTO))
		Dim lAttributeList As New List(Of Decimal) From {AttributePref}
		Dim lSpec As New List(Of SpecValues)
		PopulateSpecValues(aRows, lSpec)
		Dim lAttributeFromSpecs As List(Of AttributeDTO) = Specification.GetAttributeValuesFromSpecs(lSpec, lAttributeList, True).ToList()
		BuildAttributes(aRows, lAttributeList, lAttributeFromSpecs)
	End Sub

	''' <summary>
	''' Replaces each row's attribute list. The value comes from the entry matching the row's
	''' specification, version and attribute id, or stays empty when there is none. Styling is asked
	''' for every value, empty ones too. A failing styling call is logged and the attribute is still
	''' added, just without style.
	''' </summary>
	Private Sub BuildAttributes(aRows As List(Of FormulationBuilderRowDTO), aAttributeList As List(Of Decimal), aAttributeFromSpecs As List(Of AttributeDTO))
		For Each lRow In aRows
			lRow.Attributes = New List(Of FormulationBuilderAttributeDTO)
			For Each lAttribute In aAttributeList
				Dim lAttributeDto As AttributeDTO = aAttributeFromSpecs.FirstOrDefault(Function(x) x.ParentId = lRow.SP AndAlso x.ParentVersion = lRow.SP_Version AndAlso x.ID = lAttribute)
				Dim lAttributeToAdd As New FormulationBuilderAttributeDTO
				If lAttributeDto IsNot Nothing Then
					lAttributeToAdd.Value = lAttributeDto.Value
				End If
				Try
					If AttributeStyling IsNot Nothing Then
						Using New CustomCodeStopwatchScope(Session, AttributeStyling)
							Dim lStyle As FormulationBuilderAttributeStyling = AttributeStyling.GetStyleForAttributeValue(lAttributeToAdd.Value)
							If lStyle IsNot Nothing Then
								lAttributeToAdd.CellStyle = lStyle.Cell
								lAttributeToAdd.RowStyle = lStyle.Row
							End If
						End Using
					End If
				Catch ex As Exception
					Const lErrorMessage = "Custom function invocation '{0}' of type '{1}' failed!"
					Dim lMessage = String.Format(lErrorMessage, mCustomFunctionName, GetType(IFormulationBuilderAttributeStyling).Name)
					Log.Error(lMessage, ex)
				End Try
				lRow.Attributes.Add(lAttributeToAdd)
			Next
		Next
	End Sub

	''' <summary>
	''' Keeps only the first occurrence of each specification and version pair; for example, three
	''' rows using the same pair produce one entry.
	''' </summary>
	Private Shared Sub PopulateSpecValues(aRows As List(Of FormulationBuilderRowDTO), ByRef aList As List(Of SpecValues))
		For Each lMaterial In aRows
			If Not aList.Any(Function(x) x.Specification.Value = lMaterial.SP AndAlso x.SpecificationVersion.Value = lMaterial.SP_Version) Then
				aList.Add(New SpecValues With {
						.Specification = lMaterial.SP,
						.SpecificationVersion = lMaterial.SP_Version
						})
			End If
		Next
	End Sub

	''' <summary>
	''' Pre-order depth-first walk: a row is populated and added before its children, so each child
	''' finds its parent's cells already filled and the result is in tree order.
	''' </summary>
	Private Sub BuildFormulaWorkbenchHierarchy(aParentId As Decimal, aMaterials As List(Of FormulationBuilderRowDTO), aMaterialEntities As List(Of RndvFmMat), aFormulations As List(Of FormulationBuilderColumnDTO), aCurrentMaterial As FormulationBuilderRowDTO, aResult As List(Of FormulationBuilderRowDTO))
		PopulateCellsForFormulaWorkbench(aParentId, aCurrentMaterial, aMaterials, aMaterialEntities, aFormulations)
		Dim lChildren As List(Of FormulationBuilderRowDTO) = aMaterials.Where(Function(x) x.parentId.Value = aCurrentMaterial.id).ToList()
		aResult.Add(aCurrentMaterial)
		If lChildren.Count > 0 Then
			For Each lChildMat In lChildren
				BuildFormulaWorkbenchHierarchy(aCurrentMaterial.id, aMaterials, aMaterialEntities, aFormulations, lChildMat, aResult)
			Next
			aCurrentMaterial.hasChildren = True
		End If
	End Sub

	''' <summary>
	''' Requests one fresh id less than the number of columns. Every column except the last gets a
	''' fresh id and no quantities. The last column, the one just appended, reuses the stored
	''' UNIQUE_ID and gets the stored quantities. For example, with three columns, cells 0 and 1 get
	''' new ids and cell 2 the stored values. Parent ids come from the parent row's cell at the same
	''' index, or 0 for the root.
	''' </summary>
	Private Sub PopulateCellsForFormulaWorkbench(aParentId As Decimal, aMaterial As FormulationBuilderRowDTO, aMaterials As List(Of FormulationBuilderRowDTO), aMaterialEntities As List(Of RndvFmMat), aFormulations As List(Of FormulationBuilderColumnDTO))
		If aFormulations IsNot Nothing AndAlso aFormulations.Count > 0 Then
			Dim lIndex = 0
			Dim lCount = aFormulations.Count - 1
			Dim lUniqueIds = FormulationMaterials.GetFormulationMaterialUniqueIDs(lCount)
			Dim lDbEntity = aMaterialEntities.First(Function(x) x.UNIQUE_ID = aMaterial.id)
			Dim lParentMaterial = aMaterials.FirstOrDefault(Function(x) x.id = aParentId)

			For Each lFormulation In aFormulations
				Dim lParentId As Decimal
				If lParentMaterial IsNot Nothing Then
					lParentId = lParentMaterial.Cells(lIndex).MaterialUniqueId
				End If
				Dim lCell = New FormulationBuilderRowCellDTO() With {
					.MaterialUniqueId = If(lIndex = lCount, aMaterial.id, lUniqueIds(lIndex)),
					.ParentUniqueId = lParentId,
					.FormulationId = lFormulation.Id
				}
				If lIndex = lCount Then
					lCell.Quantity = lDbEntity.QUANTITY
					lCell.RelativeQuantity = lDbEntity.RELATIVE_QTY
					lCell.RolledupQuantity = lDbEntity.ROLLEDUP_QTY
					lCell.RescaledQuantity = lDbEntity.RESCALED_QTY
				End If
				aMaterial.Cells.Add(lCell)
				lIndex += 1
			Next
		End If
	End Sub

	''' <summary>
	''' Throws when the explosion item has an error or no component version. Each node gets a new
	''' row id and a level one above its parent's; for example, a parent level of 0 gives the root
	''' level 1 and its children level 2. The row is added to aMaterials before recursing, because
	''' children look up their parent's cells there.
	''' </summary>
	Private Sub BuildSpecificationHierarchyList(aExplosionResult As BillOfMaterialExplosionItemDTO, aParentId As Decimal?, aParentLvl As Decimal, aFormulations As List(Of FormulationBuilderColumnDTO), aIsLoadAsSpec As Boolean, aMaterials As List(Of FormulationBuilderRowDTO), aResult As List(Of FormulationBuilderRowDTO))
		If aExplosionResult.ComponentSpVersion Is Nothing OrElse Not String.IsNullOrEmpty(aExplosionResult.ExplosionError) Then
			Throw New Common.Exceptions.BusinessException("BOM Explosion failed, preventing the load of the added material!")
		End If
		aParentLvl = aParentLvl + 1
		Dim lMaterialId = GetFormulationBuilderMaterialUniqueID()
		Dim lMaterial As New FormulationBuilderRowDTO() With
			{
				.id = lMaterialId,
				.SP = aExplosionResult.ComponentSp,
				.SP_Version = aExplosionResult.ComponentSpVersion,
				.Level = aParentLvl,
				.Description = aExplosionResult.ComponentDescription,
				.MaterialValue = aExplosionResult.ComponentMaterialValue,
				.parentId = aParentId
			}
		PopulateCells(aParentId, lMaterial, aExplosionResult, aMaterials, aFormulations, aIsLoadAsSpec)
		aMaterials.Add(lMaterial)
		aResult.Add(lMaterial)
		If aExplosionResult.Items.Count > 0 Then
			For Each lChildExplResult In aExplosionResult.Items
				BuildSpecificationHierarchyList(lChildExplResult, lMaterialId, aParentLvl, aFormulations, aIsLoadAsSpec, aMaterials, aResult)
			Next
			lMaterial.hasChildren = True
		End If
	End Sub

	''' <summary>
	''' Requests one id per column. A cell's parent is the parent row's cell at the same index or,
	''' without a parent row, the column header, so top-level rows hang off each formulation's
	''' header. The explosion quantity goes into every cell, or only the last one when
	''' aPopulateValueOnlyLast is set, and those cells start with rescaled quantity 0.
	''' </summary>
	Private Sub PopulateCells(aParentId As Decimal?, aMaterial As FormulationBuilderRowDTO, aExplosionItem As BillOfMaterialExplosionItemDTO, aMaterials As List(Of FormulationBuilderRowDTO), aFormulations As List(Of FormulationBuilderColumnDTO), aPopulateValueOnlyLast As Boolean)
		If aFormulations IsNot Nothing AndAlso aFormulations.Count > 0 Then
			Dim lIndex As Integer = 0
			Dim lCount = aFormulations.Count - 1
			Dim lUniqueIds = FormulationMaterials.GetFormulationMaterialUniqueIDs(lCount + 1)
			Dim lParentMaterial As FormulationBuilderRowDTO = Nothing
			If aParentId IsNot Nothing Then
				lParentMaterial = aMaterials.FirstOrDefault(Function(x) x.id = aParentId.Value)
			End If
			For Each lFormula In aFormulations
				Dim lParentId As Decimal
				If lParentMaterial IsNot Nothing Then
					lParentId = lParentMaterial.Cells(lIndex).MaterialUniqueId
				Else
					lParentId = aFormulations(lIndex).MaterialUniqueId
				End If

				Dim lCell = New FormulationBuilderRowCellDTO() With {
				.MaterialUniqueId = lUniqueIds(lIndex),
				.FormulationId = lFormula.Id,
				.ParentUniqueId = lParentId
				}
				If Not aPopulateValueOnlyLast OrElse (aPopulateValueOnlyLast AndAlso lIndex = lCount) Then
					If aExplosionItem IsNot Nothing Then
						If aExplosionItem.Quantity IsNot Nothing Then
							lCell.Quantity = aExplosionItem.Quantity
							lCell.RescaledQuantity = 0
						End If
					End If
				End If
				aMaterial.Cells.Add(lCell)
				lIndex += 1
			Next
		End If
	End Sub

	''' <summary>
	''' Loads the sheet, its columns ordered by COL, and every material of every request on the
	''' sheet with its attributes and one matching price. It then builds each column header's child
	''' tree. The first column's tree defines the rows, and matching materials from the other
	''' columns fill their cells. After that come cell id generation, attributes, prices and the
	''' price calculation. Throws when the sheet or any column's header is missing.
	''' </summary>
	Private Function GetFormulationBuilder(aSheetId As Decimal) As FormulationBuilderDTO
		Dim lRndvFbSheet = Session.Context.RndvFbSheet.FirstOrDefault(Function(x) x.SH = aSheetId)
		If lRndvFbSheet Is Nothing Then
			Throw New Common.Exceptions.BusinessException(String.Format("Cannot load Formulation Builder with Id {0}", aSheetId))
		End If

		Dim lRndvFbSheetColumns = (From x In Session.Context.RndvFbSheetColumn
								   Where x.SH = aSheetId).ToList()

		Dim lOrderedFormulations As List(Of RndvFbSheetColumn) = lRndvFbSheetColumns.OrderBy(Function(x) x.COL).ToList()

		Dim lRequestsOnSheet = (From x In lRndvFbSheetColumns
								Select x.RQ
								).ToList()

		' Include loads the attribute rows with the materials, so the loop below reads them
		' without one query per material.
		Dim lListMaterials = (From x In Session.Context.RndvFmMat.Include("RndvFmMatAu")
							  Where lRequestsOnSheet.Contains(x.RQ)
							  Select x).ToList()

		Dim lPriceMats = (From x In Session.Context.RndvFmMatPrice
						  Where lRequestsOnSheet.Contains(x.RQ) AndAlso
								  x.LO = 0 AndAlso
								  x.PC_TYPE_ID = 1
						  Select x).ToList()

		Dim lResultMaterials = New List(Of FormulationMaterialDTO)
		For Each y In lListMaterials
			Dim lResultMaterial = RnD.BusinessLayer.EF.Common.CustomMapper.RndvFmMat_FullDtoCompiled.Invoke(y)

			' At most one price row is attached per material, the first with the same unique id.
			Dim lPriceMat = lPriceMats.FirstOrDefault(Function(x) x.MAT_UNIQUE_ID = y.UNIQUE_ID)
			If lPriceMat IsNot Nothing Then
				lResultMaterial.Prices.Add(New FormulationPriceDTO() With {
							.MaterialUniqueID = lPriceMat.MAT_UNIQUE_ID,
							.ContributedPrice = lPriceMat.CONTRIBUTED_PRICE,
							.Price = lPriceMat.PRICE,
							.RolledupPrice = lPriceMat.ROLLEDUP_PRICE
							})
			End If

			For Each z As RndvFmMatAu In y.RndvFmMatAu
				lResultMaterial.Attributes.Add(New FormulationAttributeDTO() With {
											.Request = z.RQ,
											.MaterialUniqueID = z.MAT,
											.AttributeId = z.AU,
											.AttributeVersion = z.AU_VERSION,
											.AttributeSequence = z.AUSEQ,
											.Value = z.VALUE
											})
			Next
			lResultMaterials.Add(lResultMaterial)
		Next

		Dim lMaterialsInColumns As New List(Of FormulationMaterialDTO)
		Dim lResult As New FormulationBuilderDTO() With
			{
				.Formulations = New List(Of FormulationBuilderColumnDTO)
			}

		For Each lFormulation As RndvFbSheetColumn In lOrderedFormulations
			' A header is the request's material with parent 0, as written by
			' AddHeaderMaterialToDb; First throws if a column's request has none.
			Dim lHeaderMaterial = lResultMaterials.First(Function(x) x.Request = lFormulation.RQ AndAlso x.ParentUniqueId = 0)
			lMaterialsInColumns.Add(lHeaderMaterial)

			lResult.Formulations.Add(New FormulationBuilderColumnDTO With
			  {
			  .Id = lFormulation.FM,
			  .SheetId = aSheetId,
				.MaterialUniqueId = lFormulation.MAT_UNIQUE_ID,
			  .Order = lFormulation.COL,
			  .ShortDescription = lFormulation.SHORT_DESCRIPTION,
			  .RQ = lFormulation.RQ,
				.Quantity = lHeaderMaterial.Quantity(),
				.RescaledQuantity = lHeaderMaterial.RescaledQuantity(),
				.RelativeQuantity = lHeaderMaterial.RelativeQuantity(),
				.RolledupQuantity = lHeaderMaterial.RolledupQuantity()
			 }
		  )
		Next

		For Each lMaterial In lMaterialsInColumns
			lMaterial.Children = GetChildren(lResultMaterials, lMaterial)
		Next
		' The first column by COL supplies the row structure; it is removed so the list holds only
		' the other columns, whose top-level children are flattened and sorted by Order for
		' merging.
		Dim lRoot = lMaterialsInColumns(0)
		lMaterialsInColumns.Remove(lRoot)

		lResult.Id = aSheetId
		lResult.CreatedOn = lRndvFbSheet.CREATED_ON
		lResult.ShortDescription = lRndvFbSheet.SHORT_DESC
		lResult.Description = lRndvFbSheet.DESCRIPTION
		lResult.Materials = New List(Of FormulationBuilderRowDTO)
		Dim lCellCreator As New FormulationBuilderCellCreator(lOrderedFormulations)
		MergeChildren(Nothing, lResult.Materials, lRoot, lMaterialsInColumns.SelectMany(Function(x) x.Children).OrderBy(Function(x) x.Order).ToList(), lCellCreator)
		' Runs after all rows are merged, so it can assign ids for the cells the cell creator left
		' without one.
		lCellCreator.GenerateUniqueIds(FormulationMaterials)
		LoadAllData(lResult.Materials)
		Dim lRequestQuantityCalculations As New FormulationBuilderQuantityCalculations(Session)
		lRequestQuantityCalculations.CalculatePrices(lResult)
		Return lResult
	End Function

	''' <summary>
	''' For each child of the leading column's material, builds a row and finds the same
	''' specification and version among the other columns' children; those occurrences fill their
	''' columns' cells, and their children feed the recursion. Whatever is still in
	''' aColumnFormulationsChildren after the loop is added as extra rows. Returns True when the
	''' material had children or extra rows were added, which becomes the parent's hasChildren.
	''' </summary>
	Private Shared Function MergeChildren(aParent As FormulationBuilderRowDTO, aResult As List(Of FormulationBuilderRowDTO), aRootMat As FormulationMaterialDTO, aColumnFormulationsChildren As List(Of FormulationMaterialDTO), aCellCreator As FormulationBuilderCellCreator) As Boolean
		For Each lChildMat In aRootMat.Children
			Dim lRowMat = FormulationBuilderMapper.Map(lChildMat)
			lRowMat.parentId = If(aParent IsNot Nothing, CType(aParent.id, Decimal?), Nothing)
			Dim lLoadedOccurances As List(Of FormulationMaterialDTO) = aCellCreator.GetFirstChildOccurance(aColumnFormulationsChildren, lChildMat.Specification, lChildMat.SpecificationVersion)
			Dim lLoadedMaterials = New List(Of FormulationMaterialDTO) From {
				lChildMat
			}
			lLoadedMaterials.AddRange(lLoadedOccurances)
			aCellCreator.FillCells(lRowMat, aParent, lLoadedMaterials)
			aResult.Add(lRowMat)
			lRowMat.hasChildren = MergeChildren(lRowMat, aResult, lChildMat, lLoadedOccurances.SelectMany(Function(x) x.Children).OrderBy(Function(x) x.Order).ToList(), aCellCreator)
		Next
		Dim lResult = aColumnFormulationsChildren.Count > 0
		If lResult Then
			MergeRemainingChildren(aParent, aResult, aColumnFormulationsChildren, aCellCreator)
		End If
		Return If(aRootMat.Children.Count > 0, True, lResult)
	End Function

	''' <summary>
	''' Takes leftover materials from the front one at a time, so the loop ends even if no
	''' occurrence is found. Each leftover becomes its own row, combined with any same specification
	''' and version occurrences still in the list.
	''' </summary>
	Private Shared Sub MergeRemainingChildren(aParent As FormulationBuilderRowDTO, aResult As List(Of FormulationBuilderRowDTO), aColumnFormulationsChildren As List(Of FormulationMaterialDTO), aCellCreator As FormulationBuilderCellCreator)
		While aColumnFormulationsChildren.Count > 0
			Dim lChildMat = aColumnFormulationsChildren(0)
			aColumnFormulationsChildren.RemoveAt(0)
			Dim lLoadedOccurances As List(Of FormulationMaterialDTO) = aCellCreator.GetFirstChildOccurance(aColumnFormulationsChildren, lChildMat.Specification, lChildMat.SpecificationVersion)
			Dim lLoadedMaterials = New List(Of FormulationMaterialDTO) From {
							lChildMat
			}
			Dim lRowMat = FormulationBuilderMapper.Map(lChildMat)
			lRowMat.parentId = If(aParent IsNot Nothing, CType(aParent.id, Decimal?), Nothing)
			lLoadedMaterials.AddRange(lLoadedOccurances)
			aCellCreator.FillCells(lRowMat, aParent, lLoadedMaterials)
			aResult.Add(lRowMat)
			lRowMat.hasChildren = MergeChildren(lRowMat, aResult, lChildMat, lLoadedOccurances.SelectMany(Function(x) x.Children).OrderBy(Function(x) x.Order).ToList(), aCellCreator)
		End While
	End Sub

	''' <summary>
	''' Sets Children on every descendant of the material, matched by request and parent unique id,
	''' and returns the direct children. Each level rescans the whole list.
	''' </summary>
	Private Shared Function GetChildren(aMats As List(Of FormulationMaterialDTO), aMaterial As FormulationMaterialDTO) As List(Of FormulationMaterialDTO)
		Dim lMats = aMats.Where(Function(x) x.Request = aMaterial.Request AndAlso x.ParentUniqueId = aMaterial.MaterialUniqueID).ToList()
		For Each lMat In lMats
			lMat.Children = GetChildren(aMats, lMat)
		Next
		Return lMats
	End Function
End Class

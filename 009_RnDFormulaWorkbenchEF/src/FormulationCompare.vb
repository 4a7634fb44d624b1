' Builds side-by-side comparison data for a list of formulation ids. It produces a material tree
' with one value cell per formulation, component quantity grids, rows of favourite fields, and the
' header definitions that go with each. In every grid, value cell "CellN" belongs to the
' formulation at position N of the requested list, and GetFormulationHeader returns headers in
' that same order so columns and cells line up. For the tree, the dynamic query builder returns
' flat records, BuildCompareHierarchy nests them per formulation, SetHierarchyData merges them
' into shared rows, and SetGroupingHierarchy collapses the rows the caller grouped. Component
' grids put the first formulation's layout attribute columns before the formulation columns, so
' header and rows must use the same attribute count.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Component
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.FormulaWorkbench.EF.Formulation
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Common.Exceptions

''' <summary>
''' Uses the Session inherited from BusinessObject both for direct queries on Session.Context and
''' for creating the helper services below.
''' </summary>
Public Class FormulationCompare
    Inherits BusinessObject
    Implements FWB.Formulation.IFormulationCompare


#Region "Private members"

    ''' <summary>
    ''' Backing fields for the lazily created helpers. Each is set on first use of its property and
    ''' then reused for the life of this instance, so read them only through the properties.
    ''' </summary>
    Private mMaterialComponents As FWB.Formulation.IFormulationMaterialComponents
    Private mComponents As IComponent
    Private mFormulationQueryBuilder As FormulationCompareDynamicBuilder
    Private mLayouts As FWB.Formulation.IFormulationAssignedLayouts
#End Region

#Region "Ctor"

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub
#End Region

#Region "Privates Properties"

    ''' <summary>
    ''' Component service, resolved from a container built on the current session the first time it
    ''' is needed. Only the component row builders call it, to load attribute details.
    ''' </summary>
    Private ReadOnly Property Components As IComponent
        Get
            If mComponents Is Nothing Then
                mComponents = New BelmebexIoCContainer(Session).Instance.Component
            End If
            Return mComponents
        End Get
    End Property

    Private ReadOnly Property MaterialComponents As FWB.Formulation.IFormulationMaterialComponents
        Get
            If mMaterialComponents Is Nothing Then
                mMaterialComponents = New FWBBusinessObjectFactory(Session).FormulationComponents
            End If
            Return mMaterialComponents
        End Get
    End Property

    ''' <summary>
    ''' Query builder used only by LoadComparisonResults to fetch the flat comparison records.
    ''' </summary>
    Private ReadOnly Property FormulationCompareDynamicQueryBuilder As FormulationCompareDynamicBuilder
        Get
            If mFormulationQueryBuilder Is Nothing Then
                mFormulationQueryBuilder = New FormulationCompareDynamicBuilder(Session)
            End If
            Return mFormulationQueryBuilder
        End Get
    End Property

    ''' <summary>
    ''' Layout service, used to find the GridLayout layout (GetFormulationLayoutProperties) and the
    ''' ComponentCompositionGrid layout (GetComponentLayoutAttributeDetails) assigned to a
    ''' formulation.
    ''' </summary>
    Private ReadOnly Property Layouts As FWB.Formulation.IFormulationAssignedLayouts
        Get
            If mLayouts Is Nothing Then
                mLayouts = New FWBBusinessObjectFactory(Session).FormulationAssignedLayouts
            End If
            Return mLayouts
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns the component grid for one material across formulations. aLevel 0 selects each
    ''' formulation's main material, ignoring aMaterialValue. Any other level matches on both level
    ''' and material value.
    ''' </summary>
    Public Function LoadComponentComparisonData(ByVal aFormulations As List(Of Decimal?), ByVal aMaterialValue As String, ByVal aLevel As Decimal, ByVal valueType As ComparisonType) As MaterialComponentCompareDTO Implements IFormulationCompare.LoadComponentComparisonData
        ' Rows is created up front, so an empty request or an unsupported valueType returns an
        ' empty list rather than no list.
        Dim lInnerData As New MaterialComponentCompareDTO() With {.Rows = New List(Of MaterialComponentCompareRowDTO)}

        If aFormulations.Count > 0 Then
            PopulateComponentCompareData(lInnerData, aMaterialValue, aLevel, valueType, aFormulations)
        End If

        Return lInnerData
    End Function

    ''' <summary>
    ''' Builds the material tree compared across formulations, then applies the caller's row
    ''' groupings. aGroupedItems is changed in place and also returned in Groupings.
    ''' </summary>
    Public Function LoadComparisonResults(ByVal aFormulations As List(Of Decimal?), ByVal aValueField As String, ByVal aComparisonType As ComparisonType, ByVal aFormat As String, ByVal aGroupedItems As List(Of Grouping)) As FormulationCompareResultsTreeListDTO Implements IFormulationCompare.LoadComparisonResults
        ' With no formulations the result is returned before any query runs, and neither Rows nor
        ' Groupings is set here.
        If aFormulations.Count = 0 Then
            Return New FormulationCompareResultsTreeListDTO()
        End If
        ' One flat list holds the records of all requested formulations. Each record carries its
        ' formulation id, level, parent id, unique id, sort order and displayed value, and these
        ' are used to rebuild the trees below.
        Dim lFormulationMaterialComparisons = FormulationCompareDynamicQueryBuilder.BuildDynamicQuery(aFormulations, aValueField, aComparisonType)
        Dim lMaterialHierarchyComparison As New Collections.Generic.List(Of FormulationMaterialComparisonDTO)
        Dim lInnerData As New FormulationCompareResultsTreeListDTO() With {.Rows = New Generic.List(Of MaterialCompareRowDTO)}
        ' One value cell per requested formulation, counting formulations that return no records,
        ' so cell positions always match request positions.
        Dim lNumberOfCells As Integer = aFormulations.Count
        ' Distinct top-level material values seen across formulations. These equal the
        ' UniqueHierarchyId of the root rows, so they can serve as a grouping of all roots.
        Dim lAllGroupedItems As New List(Of String)

        For Each aFormulationID As Nullable(Of Decimal) In aFormulations
            ' Only the first level-0 record of each formulation is taken as its root. Calling
            ' .Value requires every requested id to be non-null.
            Dim lFormulationMainLevelMaterial = lFormulationMaterialComparisons.Where(Function(x) x.Level = 0 AndAlso x.RequestId = aFormulationID.Value).FirstOrDefault
            If Not lFormulationMainLevelMaterial Is Nothing Then
                If Not lAllGroupedItems.Contains(lFormulationMainLevelMaterial.MaterialValue) Then
                    lAllGroupedItems.Add(lFormulationMainLevelMaterial.MaterialValue)
                End If
                ' Attaches each root's descendants recursively before the rows are built.
                BuildCompareHierarchy(lFormulationMainLevelMaterial, lFormulationMaterialComparisons, aFormulationID.Value)
            End If
            ' Nothing is added as well when a formulation has no root, which keeps this list's
            ' positions equal to the request positions used as cell indexes below.
            lMaterialHierarchyComparison.Add(lFormulationMainLevelMaterial)
        Next

        ' lIndexer is passed ByRef through all SetHierarchyData calls and is increased before each
        ' new row, so the first row gets id 1 and ids never repeat across formulations.
        Dim lIndexer As Integer = 0
        Dim lFormulationNr As Integer = 0
        ' lFormulationNr also advances for formulations without a root. For requested ids A, B and
        ' C where B has no root, A fills Cell0, C fills Cell2, and Cell1 stays empty in every row.
        For Each lFormulationMainLevelMaterialHierarchy As FormulationMaterialComparisonDTO In lMaterialHierarchyComparison
            If Not lFormulationMainLevelMaterialHierarchy Is Nothing Then
                SetHierarchyData(lInnerData, lIndexer, lFormulationMainLevelMaterialHierarchy, Nothing, lNumberOfCells, lFormulationNr, aFormat)
            End If
            lFormulationNr += 1
        Next

        If Not aGroupedItems Is Nothing AndAlso aGroupedItems.Count > 0 Then
            ' A first grouping with id "initGrouped" is a marker, not a real grouping. It is
            ' removed, and the remaining groupings are adjusted only when more than one distinct
            ' root material exists.
            If aGroupedItems.First.GroupingId.Equals("initGrouped") Then
                aGroupedItems.Remove(aGroupedItems.First)
                If lAllGroupedItems.Count > 1 Then
                    ' A grouping of all root materials is added at level 0 only when the caller
                    ' supplied none. With roots "M1" and "M2", it names both, so their rows are
                    ' merged into one.
                    If aGroupedItems.FirstOrDefault(Function(x) x.Level = 0) Is Nothing Then
                        Dim lFirstItemGrouping As Grouping = New Grouping()
                        lFirstItemGrouping.GroupedItems = lAllGroupedItems
                        lFirstItemGrouping.GroupingId = "0"
                        lFirstItemGrouping.GroupingParent = Nothing
                        lFirstItemGrouping.Level = 0
                        aGroupedItems.Insert(0, lFirstItemGrouping)
                    End If
                    ' Groupings are renumbered "0", "1", ... in list order, so the inserted root
                    ' grouping, when present, always gets "0". With a single root material no
                    ' renumbering happens and the ids stay as supplied.
                    Dim lNewIndex As Integer = 0
                    For Each lGroupItem In aGroupedItems
                        lGroupItem.GroupingId = lNewIndex.ToString()
                        lNewIndex += 1
                    Next
                End If
            End If
        End If

        ' Merging runs after all formulations have filled their cells, so ConcatenateRowData can
        ' copy every formulation's values into the surviving row.
        SetGroupingHierarchy(lInnerData, aGroupedItems)

        lInnerData.Groupings = aGroupedItems

        Return lInnerData
    End Function

    ''' <summary>
    ''' Header for the material tree. It has two fixed columns bound to the row's Material and
    ''' Description, then one column per formulation bound to Cells.Cell0, Cells.Cell1, ... in
    ''' request order.
    ''' </summary>
    Public Function LoadComparisonResultsHeader(ByVal aFormulations As List(Of Decimal?)) As RnDSuiteTreeListCompareHeaderDTO Implements IFormulationCompare.LoadComparisonResultsHeader
        Dim lInnerData As New RnDSuiteTreeListCompareHeaderDTO With {.Cells = New List(Of RndSuiteTreeListCompareHeaderCellDTO)}
        ' Styles here carry the same "\\#" escaped form that the tree-list overload of
        ' PopulateDynamicObjectHeaderData writes for formulation columns.
        lInnerData.Cells.Add(New RndSuiteTreeListCompareHeaderCellDTO() With {.Editable = False, .DataObject = "Material", .Style = "color:\\#464646;", .CellRows = New Collections.Generic.List(Of String) From {"Material"}})
        lInnerData.Cells.Add(New RndSuiteTreeListCompareHeaderCellDTO() With {.Editable = False, .DataObject = "Description", .Style = "color:\\#464646;", .CellRows = New Collections.Generic.List(Of String) From {"Description"}})
        Dim lFormulationHeaders = GetFormulationHeader(aFormulations)
        PopulateDynamicObjectHeaderData(lInnerData, lFormulationHeaders)
        Return lInnerData
    End Function

    ''' <summary>
    ''' Header for the component grid. After the two fixed columns come the attribute columns, then
    ''' the formulation columns, using the same cell numbering as CreateNewComponentRow and
    ''' CreateNewRolledupComponentRow.
    ''' </summary>
    Public Function LoadComponentComparisonResultsHeader(ByVal aFormulations As List(Of Decimal?)) As FormulationCompareGridHeaderDTO Implements IFormulationCompare.LoadComponentComparisonResultsHeader
        Dim lInnerData As New FormulationCompareGridHeaderDTO With {.Cells = New List(Of FormulationCompareGridHeaderCellDTO)}
        lInnerData.Cells.Add(New FormulationCompareGridHeaderCellDTO() With {.Editable = False, .DataObject = "ShortDescription", .Style = "color: #464646;", .CellRows = New Collections.Generic.List(Of String) From {"ShortDescription"}})
        lInnerData.Cells.Add(New FormulationCompareGridHeaderCellDTO() With {.Editable = False, .DataObject = "Description", .Style = "color: #464646;", .CellRows = New Collections.Generic.List(Of String) From {"Description"}})
        Dim idx As Integer = 0
        If aFormulations.Count > 0 Then

            ' Attribute columns come from the first formulation's layout only, and the same list
            ' is used for all rows. With an empty request only the two fixed columns are returned.
            Dim lAttributeResultsList = GetComponentLayoutAttributeDetails(aFormulations.Item(0))

            For Each result In lAttributeResultsList
                ' Attribute i is bound to Cells.Cell{i}. Each header shows the attribute's short
                ' description in brackets above its display title.
                lInnerData.Cells.Add(New FormulationCompareGridHeaderCellDTO() With {.Editable = False, .DataObject = String.Format("Cells.Cell{0}", idx), .Style = "color: #006400;", .CellRows = New Collections.Generic.List(Of String) From {String.Format("[{0}]", result.ShortDescription), result.DisplayTitle}, .ComparisonType = ComparisonType.Value})
                idx += 1
            Next

            Dim lFormulationHeaders = GetFormulationHeader(aFormulations)
            ' Formulation columns start after the attributes. With 2 attributes and 3 formulations
            ' they are bound to Cell2, Cell3 and Cell4, matching the lIndex start in the component
            ' populate methods.
            PopulateDynamicObjectHeaderData(lInnerData, lFormulationHeaders, lAttributeResultsList.Count)
        End If
        Return lInnerData
    End Function

    Public Function GetFormulationLayoutProperties(ByVal aFormulation As Decimal) As IEnumerable(Of FormulationCompareDTO) Implements IFormulationCompare.GetFormulationLayoutProperties
        Dim lLayouts As IEnumerable(Of FormulationLayoutDTO) = Layouts.GetAssignedFormulationLayouts(aFormulation)
        ' Only the first GridLayout layout is read if several are assigned.
        Dim lActiveLayout = lLayouts.Where(Function(x) x.LayoutType = LayoutType.GridLayout).FirstOrDefault
        Dim lResultedList As New List(Of FormulationCompareDTO)
        ' ColumnType has the form "<type>@<key>". The key is prefixed to name the value field
        ' read for the column. A ComponentQuantity column keyed "12_X" gives "Quantity_12".
        ' Column types not listed here produce no entry. Without a GridLayout layout assigned
        ' to the formulation the list is empty.
        If lActiveLayout Is Nothing Then
            Return lResultedList.AsEnumerable
        End If
        For Each lLayoutAttr In lActiveLayout.FormulationGridLayoutDetails
            ' The part before "@" selects the case below, and the part after it becomes the key.
            Dim lColumnType() As String = lLayoutAttr.ColumnType.Split("@")
            Dim lColumnttype = lColumnType(0)
            Dim lComparisonType As ComparisonType = ComparisonType.Undefined
            Dim lKey As String = lColumnType(1)
            Dim lDisplayTitle = lLayoutAttr.DisplayTitle

            Select Case lColumnttype
                Case EnumExtensions.GetDescription(LayoutColumnType.Material)
                    lComparisonType = ComparisonType.Material

                Case EnumExtensions.GetDescription(LayoutColumnType.CalculatedParameterMinDefValue)
                    lComparisonType = ComparisonType.CompositionMinDef
                    lKey = "Quantity_" & lKey

                Case EnumExtensions.GetDescription(LayoutColumnType.CalculatedParameterMaxDefValue)
                    lComparisonType = ComparisonType.CompositionMinDef
                    lKey = "ValueS_" & lKey

                Case EnumExtensions.GetDescription(LayoutColumnType.ComponentQuantity)
                    lComparisonType = ComparisonType.ComponentQuantity
                    Dim lSplitter() As String = lKey.Split("_")
                    lKey = "Quantity_" & lSplitter(0)

                ' Like ComponentQuantity, only the part before the first "_" is kept: "12_X" gives
                ' "ContributedQuantity_12".
                Case EnumExtensions.GetDescription(LayoutColumnType.ComponentContributedQuantity)
                    lComparisonType = ComparisonType.ComponentQuantity
                    Dim lSplitter() As String = lKey.Split("_")
                    lKey = "ContributedQuantity_" & lSplitter(0)

                Case EnumExtensions.GetDescription(LayoutColumnType.Attribute)
                    lComparisonType = ComparisonType.Value
                    lKey = "Value_" & lKey

                Case EnumExtensions.GetDescription(LayoutColumnType.ComponentAttribute)
                    lComparisonType = ComparisonType.ComponentAttributeValue
                    lKey = "Value_" & lKey

                Case EnumExtensions.GetDescription(LayoutColumnType.FormulationPrice)
                    lComparisonType = ComparisonType.Price
                    lKey = "Price_" & lKey

                Case EnumExtensions.GetDescription(LayoutColumnType.FormulationContributedPrice)
                    lComparisonType = ComparisonType.ContributedPrice
                    lKey = "ContributedPrice_" & lKey

            End Select

            ' Material columns are kept with the bare key as their value field. Every other listed
            ' type gets the prefix set above.
            If Not lComparisonType = ComparisonType.Undefined Then
                lResultedList.Add(New FormulationCompareDTO With {.DisplayTitle = lDisplayTitle, .ValueField = lKey, .ComparisonType = lComparisonType, .Format = lLayoutAttr.DisplayFormat})
            End If
        Next

        Return lResultedList.AsEnumerable
    End Function

    ''' <summary>
    ''' Header for the favourites grid. Three fixed columns (type, title, field title) come before
    ''' the formulation columns, which start at Cell0 in request order.
    ''' </summary>
    Public Function GetFormulationFavoritesHeaderData(ByVal aFormulations As List(Of Decimal?)) As FormulationCompareGridHeaderDTO Implements IFormulationCompare.GetFormulationFavoritesHeaderData
        Dim lInnerData As New FormulationCompareGridHeaderDTO With {.Cells = New List(Of FormulationCompareGridHeaderCellDTO)}
        lInnerData.Cells.Add(New FormulationCompareGridHeaderCellDTO() With {.Editable = False, .DataObject = "GaugerType", .CellRows = New Collections.Generic.List(Of String) From {"Type"}, .ComparisonType = ComparisonType.GaugerType})
        lInnerData.Cells.Add(New FormulationCompareGridHeaderCellDTO() With {.Editable = False, .DataObject = "Title", .Style = "color: #464646;", .CellRows = New Collections.Generic.List(Of String) From {"Title"}, .ComparisonType = ComparisonType.GaugerType})
        lInnerData.Cells.Add(New FormulationCompareGridHeaderCellDTO() With {.Editable = False, .DataObject = "FieldTitle", .Style = "color: #464646;", .CellRows = New Collections.Generic.List(Of String) From {"Field Title"}, .ComparisonType = ComparisonType.GaugerType})
        Dim lFormulationHeaders = GetFormulationHeader(aFormulations)
        PopulateDynamicObjectHeaderData(lInnerData, lFormulationHeaders)
        Return lInnerData
    End Function

    ''' <summary>
    ''' Builds one row per favourite field of the first formulation, with one value cell per
    ''' formulation showing that field's value.
    ''' </summary>
    Public Function GetFormulationFavoritesComparisonData(ByVal aFormulations As List(Of Decimal?)) As MaterialFavoriteCompareDTO Implements IFormulationCompare.GetFormulationFavoritesComparisonData
        Dim lInnerData As New MaterialFavoriteCompareDTO() With {.Rows = New List(Of MaterialFavoriteCompareRowDTO)}

        ' Ids that are not found are dropped. The rest are ordered in memory, after ToList, by
        ' their position in the request, with favourites loaded eagerly.
        Dim lOrderedRqs = Session.Context.RndvRq.Include("RndvFmFavorite").Where(Function(x) aFormulations.Contains(x.RQ)).ToList.OrderBy(Function(x) aFormulations.IndexOf(x.RQ))
        ' The first loaded formulation is the only one whose favourites may create rows.
        Dim lRndvRqs = lOrderedRqs.FirstOrDefault

        ' lIndex counts loaded formulations in request order and picks the value cell each one
        ' fills.
        Dim lIndex As Integer = 0

        For Each lRQ As RndvRq In lOrderedRqs
            Dim lMaterialConcentricityIds = (From m In lRQ.RndvFmFavorite Select m.MAT).ToList
            ' Only this formulation's materials that some favourite points to are loaded, so the
            ' lookups below run in memory.
            Dim lMaterials = Session.Context.RndvFmMat.Where(Function(p) lMaterialConcentricityIds.Contains(p.UNIQUE_ID) AndAlso p.RQ = lRQ.RQ).ToList()
            ' Main-level material, used for favourites that are always selected or have no
            ' material of their own.
            Dim lMainLevelMaterial = Session.Context.RndvFmMat.FirstOrDefault(Function(m) m.RQ = lRQ.RQ AndAlso m.LEVEL = 0)
            For Each lFavoriteItem As RndvFmFavorite In lRQ.RndvFmFavorite
                Dim lMaterial As RndvFmMat
                ' MAT = -1, or the always-selected flag, makes the favourite refer to the
                ' main-level material instead of looking one up by id.
                If Not lFavoriteItem.IS_ALWAYS_SELECTED = NullableBool.True AndAlso Not lFavoriteItem.MAT = -1 Then
                    lMaterial = lMaterials.FirstOrDefault(Function(mat) mat.UNIQUE_ID = lFavoriteItem.MAT)
                Else
                    lMaterial = lMainLevelMaterial
                End If
                ' A favourite whose material cannot be found fills no cell.
                If Not lMaterial Is Nothing Then
                    ' A row is matched on title, field title, key, type, material value, level and
                    ' gauger flag. All seven must be equal for a later formulation to share the
                    ' first formulation's row.
                    Dim lFavoriteRow As MaterialFavoriteCompareRowDTO = lInnerData.Rows.FirstOrDefault(Function(p) p.Title.Equals(lFavoriteItem.TITLE) AndAlso p.FieldTitle.Equals(lFavoriteItem.FIELD_TITLE) AndAlso p.Key.Equals(lFavoriteItem.KEY) _
                                                                           AndAlso p.Type.Equals(lFavoriteItem.TYPE) AndAlso p.MaterialValue.Equals(lMaterial.MATERIAL_VALUE) AndAlso p.Level.Equals(lMaterial.LEVEL) AndAlso p.AsGauger.Equals(lFavoriteItem.AS_GAUGER))
                    ' Later formulations never add rows. A favourite that only the second
                    ' formulation has is skipped, and that row's cell for the first formulation
                    ' stays empty when the second lacks the favourite.
                    If lFavoriteRow Is Nothing AndAlso lRQ.RQ = lRndvRqs.RQ Then
                        lFavoriteRow = CreateNewFavoriteRow(lFavoriteItem, lMaterial, aFormulations.Count)
                        lInnerData.Rows.Add(lFavoriteRow)
                    End If
                    If Not lFavoriteRow Is Nothing Then
                        PopulateFavoriteCellData(lFavoriteRow, lFavoriteItem, lMaterial, lIndex, lRQ.RQ)
                    End If
                End If

            Next
            lIndex += 1
        Next
        ' With no comparable favourites a single placeholder row is returned, naming the first
        ' formulation found in the requested order. With none found, Rows stays empty.
        If lInnerData.Rows.Count = 0 AndAlso Not lRndvRqs Is Nothing Then
            Dim lFavoriteRow As MaterialFavoriteCompareRowDTO = CreateDefaultFavoriteRow(String.Format("[{0}] {1}", lOrderedRqs.First.RQ_VALUE, lOrderedRqs.First.DESCRIPTION), aFormulations.Count)
            lInnerData.Rows.Add(lFavoriteRow)
        End If
        Return lInnerData

    End Function

    ''' <summary>
    ''' True only when the formulation has at least one favourite and at least one material. Both
    ''' are loaded with the formulation in one query.
    ''' </summary>
    Public Function FormulationHasFavorites(ByVal aFormulation As Decimal) As Boolean Implements IFormulationCompare.FormulationHasFavorites
        Dim lRQ = (From rq In Session.Context.RndvRq.Include("RndvFmFavorite").Include("RndvFmMat") Where rq.RQ = aFormulation).FirstOrDefault
        Return (Not lRQ.RndvFmFavorite.Count = 0 AndAlso Not lRQ.RndvFmMat.Count = 0)
    End Function

#End Region

#Region "Private Methods Fav"

    ''' <summary>
    ''' CustomMapper.Map fills the row's descriptive fields from the favourite and its material.
    ''' Then one editable, empty cell is added per requested formulation, keyed Cell0 to Cell{n-1},
    ''' for PopulateFavoriteCellData to fill.
    ''' </summary>
    Private Function CreateNewFavoriteRow(ByVal aFavoriteItem As RndvFmFavorite, ByVal aMaterial As RndvFmMat, ByVal aNrOfCells As Integer) As MaterialFavoriteCompareRowDTO
        Dim lFavoriteRow As New MaterialFavoriteCompareRowDTO
        CustomMapper.Map(aFavoriteItem, aMaterial, lFavoriteRow)

        For i As Integer = 0 To aNrOfCells - 1
            lFavoriteRow.Cells.Add(String.Format("Cell{0}", i), New MaterialFavoriteCompareRowDTO.MaterialFavoriteGridCellBaseDTO() With {.Status = RnDSuiteGridCellStatus.Editable})
        Next
        Return lFavoriteRow
    End Function

    ''' <summary>
    ''' Placeholder row whose Key carries the message. It gets the same cells as a normal row, so
    ''' the grid keeps one column per formulation.
    ''' </summary>
    Private Function CreateDefaultFavoriteRow(ByVal aFormulation As String, ByVal aNrOfCells As Integer) As MaterialFavoriteCompareRowDTO
        Dim lFavoriteRow As New MaterialFavoriteCompareRowDTO With {.Key = String.Format("Formulation {0} does not have any favorites to compare", aFormulation)}
        lFavoriteRow.Cells = New Collections.Generic.Dictionary(Of String, MaterialFavoriteCompareRowDTO.MaterialFavoriteGridCellBaseDTO)
        For i As Integer = 0 To aNrOfCells - 1
            lFavoriteRow.Cells.Add(String.Format("Cell{0}", i), New MaterialFavoriteCompareRowDTO.MaterialFavoriteGridCellBaseDTO() With {.Status = RnDSuiteGridCellStatus.Editable})
        Next
        Return lFavoriteRow
    End Function

    ''' <summary>
    ''' Fills one formulation's cell of a favourite row. TYPE selects the table, ITEM identifies the
    ''' record, and KEY is mapped by CustomMapperForProperties to a property name read late-bound
    ''' with CallByName.
    ''' </summary>
    Private Sub PopulateFavoriteCellData(ByVal aRow As MaterialFavoriteCompareRowDTO, ByVal aFavoriteItem As RndvFmFavorite, ByVal aMaterial As RndvFmMat, ByVal aCellIndex As Integer, ByVal aFormulationId As Decimal)
        ' The cell must already exist. aCellIndex ranges from 0 to the requested count minus one,
        ' the same range CreateNewFavoriteRow creates.
        Dim lFavoriteGridCell As MaterialFavoriteCompareRowDTO.MaterialFavoriteGridCellBaseDTO = aRow.Cells.Item(String.Format("Cell{0}", aCellIndex))
        Select Case aFavoriteItem.TYPE
            Case EnumExtensions.GetDescription(LayoutColumnType.Material)
                ' For material favourites the property is read from the material itself, with no
                ' extra query.
                Dim lPropType = CustomMapperForProperties.ConvertMaterialProperty(aFavoriteItem.KEY, New RndvFmMat)
                If Not aMaterial Is Nothing Then
                    lFavoriteGridCell.Value = CallByName(aMaterial, lPropType, vbGet)
                End If

            Case EnumExtensions.GetDescription(LayoutColumnType.Attribute)
                ' TYPE 0 rows hold the material's own attributes, and TYPE 1 (the next case) holds
                ' component attributes. ITEM holds the attribute id, and a missing attribute
                ' clears the cell to Nothing.
                Dim lAttribute = Session.Context.RndvFmMatAu.FirstOrDefault(Function(x) x.RQ = aFormulationId AndAlso x.AU = CType(aFavoriteItem.ITEM, Decimal) AndAlso x.MAT = aMaterial.UNIQUE_ID AndAlso x.TYPE = 0)
                lFavoriteGridCell.Value = If(Not lAttribute Is Nothing, lAttribute.VALUE, Nothing)

            Case EnumExtensions.GetDescription(LayoutColumnType.ComponentAttribute)
                Dim lAttribute = Session.Context.RndvFmMatAu.FirstOrDefault(Function(x) x.RQ = aFormulationId AndAlso x.AU = CType(aFavoriteItem.ITEM, Decimal) AndAlso x.MAT = aMaterial.UNIQUE_ID AndAlso x.TYPE = 1)
                lFavoriteGridCell.Value = If(Not lAttribute Is Nothing, lAttribute.VALUE, Nothing)

            Case EnumExtensions.GetDescription(LayoutColumnType.ComponentQuantity)
                Dim lPropType = CustomMapperForProperties.ConvertParameterProperty(aFavoriteItem.KEY, New RndvFmPs)
                Dim lSplitter() As String = aFavoriteItem.ITEM.Split(New Char() {"_"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim lPR As String = lSplitter(0)
                Dim lHeader As String = lSplitter(1)
                Dim lParameter = Session.Context.RndvFmPs.FirstOrDefault(Function(x) x.RQ = aFormulationId AndAlso x.PR = CDec(lPR) AndAlso x.MAT = aMaterial.UNIQUE_ID AndAlso x.HEADER = lHeader)
                ' When no parameter row matches, the cell keeps whatever value it already had,
                ' unlike the attribute cases, which set Nothing.
                If Not lParameter Is Nothing Then
                    lFavoriteGridCell.Value = CallByName(lParameter, lPropType, vbGet)
                End If

            ' Both min and max favourites use the same calculated parameter row, found by the
            ' parameter id in ITEM. KEY alone decides which property is read.
            Case EnumExtensions.GetDescription(LayoutColumnType.CalculatedParameterMinDefValue), EnumExtensions.GetDescription(LayoutColumnType.CalculatedParameterMaxDefValue)
                Dim lPropType = CustomMapperForProperties.ConvertCalculatedParameterProperty(aFavoriteItem.KEY, New RndvFmCPs)
                Dim lParameter = Session.Context.RndvFmCPs.FirstOrDefault(Function(x) x.RQ = aFormulationId AndAlso x.PR = CDec(aFavoriteItem.ITEM) AndAlso x.MAT = aMaterial.UNIQUE_ID)
                If Not lParameter Is Nothing Then
                    lFavoriteGridCell.Value = CallByName(lParameter, lPropType, vbGet)
                End If

            ' Both price types read the material's single price row, and KEY selects the price or
            ' contributed price property.
            Case EnumExtensions.GetDescription(LayoutColumnType.FormulationPrice), EnumExtensions.GetDescription(LayoutColumnType.FormulationContributedPrice)
                Dim lPropType = CustomMapperForProperties.ConvertMaterialPriceProperty(aFavoriteItem.KEY, New RndvFmMatPrice)
                Dim lPrice = Session.Context.RndvFmMatPrice.FirstOrDefault(Function(x) x.RQ = aFormulationId AndAlso x.MAT_UNIQUE_ID = aMaterial.UNIQUE_ID)
                If Not lPrice Is Nothing Then
                    lFavoriteGridCell.Value = CallByName(lPrice, lPropType, vbGet)
                End If
        End Select
        ' Gauger favourites attach their own min/max range to the cell. Other favourites leave
        ' MinMaxValues unchanged.
        If aFavoriteItem.AS_GAUGER = NullableBool.True Then
            lFavoriteGridCell.MinMaxValues = New MaterialFavoriteCompareRowDTO.MinMaxDTO() With {.Min = aFavoriteItem.MIN, .Max = aFavoriteItem.MAX}
        End If
    End Sub
#End Region

#Region "Privates"

    ''' <summary>
    ''' Returns one header per formulation found, ordered by request position. A duplicated id
    ''' yields a single header, placed by its first occurrence.
    ''' </summary>
    Friend Function GetFormulationHeader(ByVal aRequestIds As List(Of Decimal?)) As IEnumerable(Of RequestHeaderDTO)
        ' The query is declared as IEnumerable, so the ordering below runs in memory, where
        ' List.IndexOf can be used.
        Dim lFormulationHeader As IEnumerable(Of RequestHeaderDTO) = Session.Context.RndvRq.Where(Function(x) aRequestIds.Contains(x.RQ)).Select(CustomMapper.RndvRq_DtoCompiled)

        If lFormulationHeader Is Nothing Then
            Throw New BusinessException(GetTranslatedException("RequestsNotFound"))
        End If
        Return lFormulationHeader.OrderBy(Function(x) aRequestIds.IndexOf(x.ID))
    End Function

    ''' <summary>
    ''' Attaches children depth-first. Parent links must form a tree, because a record that is its
    ''' own ancestor would make the recursion never end.
    ''' </summary>
    Private Sub BuildCompareHierarchy(ByRef aParentMaterial As FormulationMaterialComparisonDTO, ByVal aMaterials As List(Of FormulationMaterialComparisonDTO), ByVal aFormulationId As Decimal)
        aParentMaterial.Children = GetMaterials(aParentMaterial, aMaterials, aFormulationId).ToList

        For Each lNextLevelMaterial As FormulationMaterialComparisonDTO In aParentMaterial.Children
            BuildCompareHierarchy(lNextLevelMaterial, aMaterials, aFormulationId)
        Next

    End Sub

    ''' <summary>
    ''' Children are the records of the same formulation whose Parent equals this record's unique
    ''' id, in ascending Order. The whole flat list is scanned once per parent.
    ''' </summary>
    Private Function GetMaterials(ByVal aParentMaterial As FormulationMaterialComparisonDTO, ByVal aMaterials As List(Of FormulationMaterialComparisonDTO), ByVal aFormulationId As Decimal) As IEnumerable(Of FormulationMaterialComparisonDTO)
        Return From mat In aMaterials Where mat.Parent = aParentMaterial.MaterialUniqueID AndAlso mat.RequestId = aFormulationId Order By mat.Order
    End Function


    ''' <summary>
    ''' Adds or reuses the row for one material, writes this formulation's cell, then recurses into
    ''' the children with that row as their parent row.
    ''' </summary>
    Private Sub SetHierarchyData(ByRef aInnerData As FormulationCompareResultsTreeListDTO, ByRef aRowId As Integer, ByVal aMatHierarchy As FormulationMaterialComparisonDTO, ByVal aParentRow As MaterialCompareRowDTO, ByVal aNrOfCells As Integer, ByVal aFormulationIndex As Integer, ByVal aFormat As String)
        Dim lNewDataRow As MaterialCompareRowDTO = Nothing
        ' Stays Nothing for roots, so roots match only other roots in the reuse check below.
        Dim lParentId As Nullable(Of Integer)
        If Not aParentRow Is Nothing Then
            lParentId = aParentRow.Id
        End If
        ' Rows are shared across formulations. A material with the same value and level under
        ' the same parent row reuses one row, and each formulation only fills its own cell.
        ' aRowId is ByRef and only grows when a new row is added, so row ids are unique over
        ' the whole result, not per formulation.
        If aInnerData.Rows.Any(Function(p) p.Material.Equals(aMatHierarchy.MaterialValue) AndAlso p.Level.Equals(aMatHierarchy.Level) AndAlso p.ParentId.Equals(lParentId)) Then
            lNewDataRow = aInnerData.Rows.FirstOrDefault(Function(p) p.Material.Equals(aMatHierarchy.MaterialValue) AndAlso p.Level.Equals(aMatHierarchy.Level) AndAlso p.ParentId.Equals(lParentId))
        Else
            aRowId += 1
            lNewDataRow = GetNewDataRow(aRowId, aParentRow, aMatHierarchy, aNrOfCells, aFormat)
            aInnerData.Rows.Add(lNewDataRow)
        End If
        ' The cell written is the one for aFormulationIndex. When a row is reused, other
        ' formulations' cells are left untouched.
        SetData(lNewDataRow, aMatHierarchy, aRowId, aFormulationIndex)

        ' Children are matched under the current row, so identical branches from different
        ' formulations merge level by level.
        If aMatHierarchy.Children.Count > 0 Then
            For Each lChildMaterial In aMatHierarchy.Children
                SetHierarchyData(aInnerData, aRowId, lChildMaterial, lNewDataRow, aNrOfCells, aFormulationIndex, aFormat)
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each grouping, the row named by the first item survives. Each further named row is
    ''' merged into it and removed, and the survivor is then labelled "Grouped Materials". Items are
    ''' matched against UniqueHierarchyId, and items with no matching row are skipped.
    ''' </summary>
    Private Sub SetGroupingHierarchy(ByRef aInnerData As FormulationCompareResultsTreeListDTO, ByVal aGrouopedItems As List(Of Grouping))
        If Not aGrouopedItems Is Nothing Then
            For Each lGroupingItem In aGrouopedItems
                Dim lStartingParentRow As MaterialCompareRowDTO = aInnerData.Rows.Where(Function(p) p.UniqueHierarchyId = lGroupingItem.GroupedItems(0)).FirstOrDefault()
                If Not lStartingParentRow Is Nothing Then
                    For i As Integer = 1 To lGroupingItem.GroupedItems.Count - 1
                        Dim lGroupedItemUniqueHierarchy As String = lGroupingItem.GroupedItems(i)
                        Dim lGroupedRowWithValuesToBeConcatenated As MaterialCompareRowDTO = aInnerData.Rows.Where(Function(p) p.UniqueHierarchyId = lGroupedItemUniqueHierarchy).FirstOrDefault()
                        If Not lGroupedRowWithValuesToBeConcatenated Is Nothing Then
                            ' Children are moved before the grouped row is removed, so no
                            ' remaining row points to a removed parent id.
                            ChangeChildRowParents(aInnerData, lGroupedRowWithValuesToBeConcatenated, lStartingParentRow)
                            ConcatenateRowData(lStartingParentRow, lGroupedRowWithValuesToBeConcatenated)
                            aInnerData.Rows.Remove(lGroupedRowWithValuesToBeConcatenated)
                            lStartingParentRow.Material = "Grouped Materials"
                        End If
                    Next
                    ' The grouping id is set on the first row even when none of the other items
                    ' matched a row.
                    lStartingParentRow.Grouping = lGroupingItem.GroupingId
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Moves the children of aCurrentParentRow under aNewParentRow. A child whose Material already
    ''' exists there is merged into that child, recursing into its own children, and then removed;
    ''' any other child is simply re-parented.
    ''' </summary>
    Private Sub ChangeChildRowParents(ByRef aInnerData As FormulationCompareResultsTreeListDTO, ByVal aCurrentParentRow As MaterialCompareRowDTO, ByVal aNewParentRow As MaterialCompareRowDTO)
        Dim lRowsToBeChanged = aInnerData.Rows.Where(Function(p) p.ParentId.Equals(aCurrentParentRow.Id))
        ' Deferred query, evaluated again on each use, so it also sees children re-parented
        ' earlier in this loop.
        Dim lNextRowsToBeChanged = aInnerData.Rows.Where(Function(p) p.ParentId.Equals(aNewParentRow.Id))
        ' ToList takes a snapshot because rows are removed from aInnerData.Rows inside the loop.
        For Each lRowToBeChanged In lRowsToBeChanged.ToList
            If lNextRowsToBeChanged.Any(Function(p) p.Material.Equals(lRowToBeChanged.Material)) Then
                Dim lMergedRow As MaterialCompareRowDTO = lNextRowsToBeChanged.FirstOrDefault(Function(p) p.Material.Equals(lRowToBeChanged.Material))
                ConcatenateRowData(lMergedRow, lRowToBeChanged)
                If aInnerData.Rows.Any(Function(p) p.ParentId.Equals(lRowToBeChanged.Id)) Then
                    ChangeChildRowParents(aInnerData, lRowToBeChanged, lMergedRow)
                End If
                aInnerData.Rows.Remove(lRowToBeChanged)
            Else
                lRowToBeChanged.ParentId = aNewParentRow.Id
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the input row's values only into the output row's empty cells, so existing values
    ''' win. For example, out {5, Nothing} and in {7, 3} give {5, 3}. Rows with different cell
    ''' counts are left unchanged.
    ''' </summary>
    Private Sub ConcatenateRowData(ByRef aOutRow As MaterialCompareRowDTO, ByVal aInRow As MaterialCompareRowDTO)
        If aOutRow.Cells.Count = aInRow.Cells.Count Then
            For i As Integer = 0 To aOutRow.Cells.Count - 1
                Dim lOutCell = aOutRow.Cells.Item(String.Format("Cell{0}", i))
                If lOutCell.Value Is Nothing Then
                    Dim lInCell = aInRow.Cells.Item(String.Format("Cell{0}", i))
                    lOutCell.Value = lInCell.Value
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A cell is written twice when a formulation has the same material twice at one level under
    ''' one parent. Two numbers are summed: 2.5 already stored plus "1.5" gives 4.0.
    ''' </summary>
    Private Sub SetData(ByRef aRow As MaterialCompareRowDTO, ByVal aMatHierarchy As FormulationMaterialComparisonDTO, ByVal aIndex As Decimal, ByVal aFormulationIndex As Integer)
        Dim lCell As MaterialCompareROwCellDTO = aRow.Cells(String.Format("Cell{0}", aFormulationIndex))
        If Not lCell.Value Is Nothing Then
            Dim lDecValue As Decimal
            Dim lCellDecValue As Decimal
            ' If either value fails to parse as a number in the current culture, the first value
            ' is kept and the later one is ignored.
            If Decimal.TryParse(aMatHierarchy.DisplayedValue, lDecValue) AndAlso Decimal.TryParse(lCell.Value.ToString(), lCellDecValue) Then
                Dim lNewCellValue = lCellDecValue
                lNewCellValue += lDecValue
                lCell.Value = lNewCellValue
                Exit Sub
            End If
        Else
            Dim lDecValue As Decimal
            ' Numeric text is stored as Decimal so a later duplicate can be added to it. Text that
            ' does not parse is stored as is.
            If Decimal.TryParse(aMatHierarchy.DisplayedValue, lDecValue) Then
                lCell.Value = lDecValue
                Exit Sub
            End If
            lCell.Value = aMatHierarchy.DisplayedValue
        End If

    End Sub

    ''' <summary>
    ''' UniqueHierarchyId is the chain of material values from the root joined by "_". Root "M1"
    ''' with child "M2" gives "M1_M2", and groupings refer to rows by these ids.
    ''' </summary>
    Private Function GetNewDataRow(ByVal aRowId As Integer, ByVal aParent As MaterialCompareRowDTO, ByVal aMaterialComparison As FormulationMaterialComparisonDTO, ByVal aNrOfCells As Integer, ByVal aFormat As String) As MaterialCompareRowDTO
        Dim lDataObjectRow As MaterialCompareRowDTO
        If Not aParent Is Nothing Then
            lDataObjectRow = New MaterialCompareRowDTO With {.Id = aRowId, .ParentId = aParent.Id, .Material = aMaterialComparison.MaterialValue, .Description = aMaterialComparison.MaterialDescription, .Level = aMaterialComparison.Level, .UniqueHierarchyId = aParent.UniqueHierarchyId + "_" + aMaterialComparison.MaterialValue, .Format = aFormat}
            lDataObjectRow.Cells = New Generic.Dictionary(Of String, MaterialCompareROwCellDTO)
        Else
            lDataObjectRow = New MaterialCompareRowDTO With {.Id = aRowId, .ParentId = Nothing, .Material = aMaterialComparison.MaterialValue, .Description = aMaterialComparison.MaterialDescription, .Level = aMaterialComparison.Level, .UniqueHierarchyId = aMaterialComparison.MaterialValue, .Format = aFormat}
            lDataObjectRow.Cells = New Generic.Dictionary(Of String, MaterialCompareROwCellDTO)
        End If
        Dim idx As Integer = 0

        ' One editable, empty cell per formulation, keyed Cell0 to Cell{n-1}, all with the same
        ' display format as the row.
        For idx = 0 To aNrOfCells - 1
            lDataObjectRow.Cells.Add(String.Format("Cell{0}", idx), New MaterialCompareROwCellDTO() With {.Status = RnDSuiteGridCellStatus.Editable, .Format = aFormat})
        Next

        Return lDataObjectRow
    End Function

    ''' <summary>
    ''' Only RolledupComponent and Component are handled. Any other value type leaves the rows
    ''' empty.
    ''' </summary>
    Private Sub PopulateComponentCompareData(ByRef aInnerData As MaterialComponentCompareDTO, ByVal aMaterialValue As String, ByVal aLevel As Decimal, ByVal aValueType As ComparisonType, ByVal aFormulations As List(Of Decimal?))
        If aValueType = ComparisonType.RolledupComponent Then
            PopulateRolledupComponentData(aInnerData, aMaterialValue, aLevel, aFormulations)
        ElseIf aValueType = ComparisonType.Component Then
            PopulateComponentData(aInnerData, aMaterialValue, aLevel, aFormulations)
        End If
    End Sub

    ''' <summary>
    ''' Builds one row per component short description, filling each formulation's quantity cell.
    ''' The first formulation's attribute columns come first.
    ''' </summary>
    Private Sub PopulateRolledupComponentData(ByRef aInnerData As MaterialComponentCompareDTO, ByVal aMaterialValue As String, ByVal aLevel As Decimal, ByVal aFormulations As List(Of Decimal?))
        Dim lNumberOfCells As Integer = aFormulations.Count

        Dim lAttributesList = GetComponentLayoutAttributeDetails(aFormulations.Item(0))
        ' Formulation cells start after the attribute cells, and lIndex advances for every
        ' formulation, including ones without a matching material, so cells stay aligned with the
        ' header.
        Dim lIndex As Integer = lAttributesList.Count
        For Each lFormulationID As Nullable(Of Decimal) In aFormulations
            Dim lMaterial As RndvFmMat
            If aLevel = 0 Then
                lMaterial = Session.Context.RndvFmMat.FirstOrDefault(Function(x) x.RQ = lFormulationID.Value AndAlso x.LEVEL = aLevel)
            Else
                ' If several materials match the level and value, only the first found is
                ' compared.
                lMaterial = Session.Context.RndvFmMat.FirstOrDefault(Function(x) x.RQ = lFormulationID.Value AndAlso x.LEVEL = aLevel AndAlso x.MATERIAL_VALUE = aMaterialValue)
            End If

            If Not lMaterial Is Nothing Then
                Dim lRolledupComponents As List(Of FormulationRolledupComponentDTO) = MaterialComponents.GetFormulationRolledupComponentList(lFormulationID.Value, lMaterial.UNIQUE_ID)
                For Each lRolledup As FormulationRolledupComponentDTO In lRolledupComponents
                    Dim lComponentRow As MaterialComponentCompareRowDTO
                    ' Rows are keyed by ShortDescription. A component first seen in a later
                    ' formulation gets its row then, and its cells for earlier formulations stay
                    ' empty.
                    If aInnerData.Rows.Any(Function(x) x.ShortDescription.Equals(lRolledup.ShortDescription)) Then
                        ' SingleOrDefault holds because a row is only added when none with that
                        ' short description exists.
                        lComponentRow = aInnerData.Rows.SingleOrDefault(Function(x) x.ShortDescription.Equals(lRolledup.ShortDescription))
                    Else
                        lComponentRow = CreateNewRolledupComponentRow(lRolledup, lAttributesList, lNumberOfCells)
                        aInnerData.Rows.Add(lComponentRow)
                    End If
                    PopulateRolledupComponentCellData(lRolledup, lComponentRow, lIndex)
                Next
            End If
            lIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Follows PopulateRolledupComponentData step for step, but uses the direct component list and
    ''' writes each component's Quantity instead of its rolled-up quantity.
    ''' </summary>
    Private Sub PopulateComponentData(ByRef aInnerData As MaterialComponentCompareDTO, ByVal aMaterialValue As String, ByVal aLevel As Decimal, ByVal aFormulations As List(Of Decimal?))
        Dim lNumberOfCells As Integer = aFormulations.Count

        Dim lAttributesList = GetComponentLayoutAttributeDetails(aFormulations.Item(0))
        Dim lIndex As Integer = lAttributesList.Count
        For Each lFormulationID As Nullable(Of Decimal) In aFormulations
            Dim lMaterial As RndvFmMat
            If aLevel = 0 Then
                lMaterial = Session.Context.RndvFmMat.FirstOrDefault(Function(x) x.RQ = lFormulationID.Value AndAlso x.LEVEL = aLevel)
            Else
                lMaterial = Session.Context.RndvFmMat.FirstOrDefault(Function(x) x.RQ = lFormulationID.Value AndAlso x.LEVEL = aLevel AndAlso x.MATERIAL_VALUE = aMaterialValue)
            End If

            If Not lMaterial Is Nothing Then
                Dim lComponents As List(Of FormulationComponentDTO) = MaterialComponents.GetFormulationComponentList(lFormulationID.Value, lMaterial.UNIQUE_ID)
                For Each lRolledup As FormulationComponentDTO In lComponents
                    Dim lComponentRow As MaterialComponentCompareRowDTO
                    If aInnerData.Rows.Any(Function(x) x.ShortDescription.Equals(lRolledup.ShortDescription)) Then
                        lComponentRow = aInnerData.Rows.SingleOrDefault(Function(x) x.ShortDescription.Equals(lRolledup.ShortDescription))
                    Else
                        lComponentRow = CreateNewComponentRow(lRolledup, lAttributesList, lNumberOfCells)
                        aInnerData.Rows.Add(lComponentRow)
                    End If
                    PopulateComponentCellData(lRolledup, lComponentRow, lIndex)
                Next
            End If
            lIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Returns every column of the first ComponentCompositionGrid layout except Material columns,
    ''' in layout order. Position i in this list is Cell{i} in component headers and rows. Without
    ''' such a layout the list is empty.
    ''' </summary>
    Private Function GetComponentLayoutAttributeDetails(ByVal aFormulation As Nullable(Of Decimal)) As List(Of FormulationLayoutDetailDTO)
        Dim lLayouts As IEnumerable(Of FormulationLayoutDTO) = Layouts.GetAssignedFormulationLayouts(aFormulation.Value)
        Dim lActiveLayout = lLayouts.Where(Function(x) x.LayoutType = LayoutType.ComponentCompositionGrid).FirstOrDefault
        Dim lAttributesList As New List(Of FormulationLayoutDetailDTO)
        If Not lActiveLayout Is Nothing AndAlso lActiveLayout.FormulationGridLayoutDetails.Count > 0 Then
            For Each lLayoutAttr In lActiveLayout.FormulationGridLayoutDetails
                Dim lColumnType() As String = lLayoutAttr.ColumnType.Split("@")
                Dim lColumnttype = lColumnType(0)
                Dim lValue = lColumnType(1)
                If Not lColumnttype = EnumExtensions.GetDescription(LayoutColumnType.Material) Then
                    lAttributesList.Add(lLayoutAttr)
                End If
            Next
        End If
        Return lAttributesList
    End Function

    ''' <summary>
    ''' The attribute id after "@" in each column type picks an attribute of the component's detail
    ''' data. A cell is added only when the component has that attribute, so a missing attribute
    ''' leaves no Cell{i} key at all.
    ''' </summary>
    Private Function CreateNewRolledupComponentRow(ByVal aRolledupComp As FormulationRolledupComponentDTO, aResultedAttributes As List(Of FormulationLayoutDetailDTO), ByVal aNrOfCells As Integer) As MaterialComponentCompareRowDTO
        Dim lComponentRow As New MaterialComponentCompareRowDTO With {.ComponentId = aRolledupComp.ID.Value, .ShortDescription = aRolledupComp.ShortDescription, .Description = aRolledupComp.Description}
        lComponentRow.Cells = New Generic.Dictionary(Of String, RnDSuiteGridDataCellBaseDTO)

        For i As Integer = 0 To aResultedAttributes.Count - 1
            Dim lIntermColumnType() As String = aResultedAttributes.Item(i).ColumnType.Split("@")
            Dim lColumnttype = lIntermColumnType(0)
            Dim lAttId As String = lIntermColumnType(1)

            Dim lComponentHierarchy As FormulationComponentDetailsDTO = New FormulationComponentDetailsDTO With {.ID = aRolledupComp.ID, .Version = aRolledupComp.ObjectVersion}

            ' LoadDetails fills the DTO built from the component id and version, and its
            ' Attributes list is read right after.
            Components.LoadDetails(lComponentHierarchy)

            Dim lCmpAttribute As RnD.BusinessLayer.Interfaces.Model.AttributeDTO = lComponentHierarchy.Attributes.Where(Function(x) x.ID.Value = CDec(lAttId)).FirstOrDefault()

            If Not lCmpAttribute Is Nothing Then
                lComponentRow.Cells.Add(String.Format("Cell{0}", i), New RnDSuiteGridDataCellBaseDTO() With {.Status = RnDSuiteGridCellStatus.Editable, .Value = lCmpAttribute.Value})
            End If

        Next

        ' Formulation cells follow the attributes. With 2 attributes and 3 formulations they are
        ' Cell2, Cell3 and Cell4, matching the header numbering.
        Dim lIdx As Integer = aResultedAttributes.Count
        For j As Integer = lIdx To aNrOfCells + aResultedAttributes.Count - 1
            lComponentRow.Cells.Add(String.Format("Cell{0}", j), New RnDSuiteGridDataCellBaseDTO() With {.Status = RnDSuiteGridCellStatus.Editable})
        Next
        Return lComponentRow
    End Function

    ''' <summary>
    ''' Same layout as CreateNewRolledupComponentRow, built from a direct component's id, version
    ''' and descriptions.
    ''' </summary>
    Private Function CreateNewComponentRow(ByVal aRolledupComp As FormulationComponentDTO, ByVal aResultedAttributes As List(Of FormulationLayoutDetailDTO), ByVal aNrOfCells As Integer) As MaterialComponentCompareRowDTO
        Dim lComponentRow As New MaterialComponentCompareRowDTO With {.ComponentId = aRolledupComp.ID.Value, .ShortDescription = aRolledupComp.ShortDescription, .Description = aRolledupComp.Description}
        lComponentRow.Cells = New Generic.Dictionary(Of String, RnDSuiteGridDataCellBaseDTO)

        For i As Integer = 0 To aResultedAttributes.Count - 1
            Dim lIntermColumnType() As String = aResultedAttributes.Item(i).ColumnType.Split("@")
            Dim lColumnttype = lIntermColumnType(0)
            Dim lAttId As String = lIntermColumnType(1)

            Dim lComponentHierarchy As FormulationComponentDetailsDTO = New FormulationComponentDetailsDTO With {.ID = aRolledupComp.ID, .Version = aRolledupComp.ObjectVersion}

            Components.LoadDetails(lComponentHierarchy)

            Dim lCmpAttribute As RnD.BusinessLayer.Interfaces.Model.AttributeDTO = lComponentHierarchy.Attributes.Where(Function(x) x.ID.Value = CDec(lAttId)).FirstOrDefault()

            If Not lCmpAttribute Is Nothing Then
                lComponentRow.Cells.Add(String.Format("Cell{0}", i), New RnDSuiteGridDataCellBaseDTO() With {.Status = RnDSuiteGridCellStatus.Editable, .Value = lCmpAttribute.Value})
            End If

        Next

        Dim lIdx As Integer = aResultedAttributes.Count
        For j As Integer = lIdx To aNrOfCells + aResultedAttributes.Count - 1
            lComponentRow.Cells.Add(String.Format("Cell{0}", j), New RnDSuiteGridDataCellBaseDTO() With {.Status = RnDSuiteGridCellStatus.Editable})
        Next
        Return lComponentRow
    End Function


    ''' <summary>
    ''' The target cell always exists, because each new row gets a cell for every formulation index.
    ''' </summary>
    Private Sub PopulateRolledupComponentCellData(ByVal aRolledup As FormulationRolledupComponentDTO, ByVal aComponentRow As MaterialComponentCompareRowDTO, ByVal aCellIndex As Integer)
        aComponentRow.Cells.Item(String.Format("Cell{0}", aCellIndex)).Value = aRolledup.RolledupQuantity
    End Sub

    Private Sub PopulateComponentCellData(ByVal aRolledup As FormulationComponentDTO, ByVal aComponentRow As MaterialComponentCompareRowDTO, ByVal aCellIndex As Integer)
        aComponentRow.Cells.Item(String.Format("Cell{0}", aCellIndex)).Value = aRolledup.Quantity
    End Sub

    ''' <summary>
    ''' Populates TreeList grid with dynamic header data
    ''' </summary>
    ''' <param name="aInnerData">GridData - Inner Data</param>
    ''' <param name="aFormulationHeaders">Formulation Header Data</param>
    ''' <param name="iStartingIndex">Defaulted 0, provide the starting index to set the proper celIndex </param>
    Private Sub PopulateDynamicObjectHeaderData(ByRef aInnerData As RnDSuiteTreeListCompareHeaderDTO, ByVal aFormulationHeaders As IEnumerable(Of RequestHeaderDTO), Optional ByVal iStartingIndex As Integer = 0)
        ' StatusStyle1 is cut at each "=", and "\\" is inserted after the first one.
        ' "color=#336699;" becomes "color=\\#336699;", and anything after a second "=" is dropped.
        ' Without a status style the column gets the default black style.
        Dim idx As Integer = iStartingIndex
        For Each lHeader As RequestHeaderDTO In aFormulationHeaders
            Dim lStyle As String = String.Empty
            If Not lHeader.StatusStyle1 Is Nothing Then
                Dim lStyleSplitter() As String = lHeader.StatusStyle1.Split("=")
                lStyle = lStyleSplitter(0) & "=\\" & lStyleSplitter(1)
            Else
                lStyle = "color:\\#000000;"
            End If
            ' DataObjectId carries the formulation id, so a column can be traced back to its
            ' formulation.
            aInnerData.Cells.Add(New RndSuiteTreeListCompareHeaderCellDTO() With {.Editable = False, .DataObject = String.Format("Cells.Cell{0}", idx, lHeader.ID), .DataObjectId = lHeader.ID, .Style = lStyle, .CellRows = New Collections.Generic.List(Of String) From {String.Format("[{0}]", lHeader.ShortDescription), lHeader.Description}})
            idx += 1
        Next
    End Sub

    ''' <summary>
    ''' Grid header overload. The status style is used unchanged, no DataObjectId is set, and
    ''' iStartingIndex lets the component header put formulation columns after the attribute
    ''' columns.
    ''' </summary>
    Private Sub PopulateDynamicObjectHeaderData(ByRef aInnerData As FormulationCompareGridHeaderDTO, ByVal aFormulationHeaders As IEnumerable(Of RequestHeaderDTO), Optional ByVal iStartingIndex As Integer = 0)
        Dim idx As Integer = iStartingIndex
        For Each lHeader As RequestHeaderDTO In aFormulationHeaders
            Dim lStyle As String = String.Empty
            If Not lHeader.StatusStyle1 Is Nothing Then
                lStyle = lHeader.StatusStyle1
            End If
            aInnerData.Cells.Add(New FormulationCompareGridHeaderCellDTO() With {.Editable = False, .DataObject = String.Format("Cells.Cell{0}", idx, lHeader.ID), .Style = lHeader.StatusStyle1, .CellRows = New Collections.Generic.List(Of String) From {String.Format("[{0}]", lHeader.ShortDescription), lHeader.Description}, .ComparisonType = ComparisonType.Undefined})

            idx += 1
        Next
    End Sub

#End Region

End Class

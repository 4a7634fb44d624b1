' Looks up price book entries (RndvPc) for the materials of a formulation tree, attaches them to
' the materials, saves them as formulation material price rows and maps saved rows back to DTOs.
' Building prices runs in a fixed order: GetDistinctMaterials groups the tree nodes by the MA of
' their specification, GetPrices makes one price per node for each requested (type, plant,
' dynamic) key, and MatchPricesWithMaterials merges those prices into each node's Prices list
' through CheckIfPriceExists and ReplacePrice. SaveOrUpdate compares a material DTO's prices with
' the existing rows and with rows already added in the change tracker, then updates, adds or
' removes rows. The plant location type and the query helper are looked up on first use and kept
' for the life of the instance. DoComputations reads a grid column identifier and passes the
' matching price key to QuantityCalculator.
Imports System.Data.Entity
Imports System.Globalization
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Common.History
Imports LorriVio.Logger
Imports RnD.Model.EF.ExtensionMethods

Partial Public Class FormulationPrices
    Inherits FWBBusinessObject
    Implements IFormulationPrices

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(FormulationPrices))

    ''' <summary>
    ''' -1 means the value has not been looked up yet. If no location type is described as "Plant",
    ''' FirstOrDefault returns 0 and that 0 is kept, so the query is not run again.
    ''' </summary>
    Private mPlantLoType As Decimal = -1
    Private mDynamicQuery As DynamicQueryHelper

    Private Const cPlant As String = "Plant"

    Protected Overrides Property ObjectTypeAbbreviation As String = EnumExtensions.GetDescription(ObjectType.FormulationPrice)

    Public Shadows ReadOnly Property PlantLoType As Decimal Implements IFormulationPrices.PlantLoType
        Get
            ' Runs at most once per instance and is then served from the field. Every plant filter
            ' in this class depends on this value.
            If mPlantLoType = -1 Then mPlantLoType = Session.Context.RndvLoType.Where(Function(lLoType) lLoType.DESCRIPTION = cPlant).Select(Function(lLoType) lLoType.LO_TYPE).FirstOrDefault()
            Return mPlantLoType
        End Get
    End Property

    Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
        Get
            ' Created on first use and bound to this object's session.
            If mDynamicQuery Is Nothing Then mDynamicQuery = New DynamicQueryHelper(Me.Session)
            Return mDynamicQuery
        End Get
    End Property

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' The price headers (price books) a formulation can take its prices from, filtered, ordered
    ''' and paged as the price headers are.
    ''' </summary>
    Public Function GetFormulationPricesPossibilities(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer) As ODataWrapper(Of PriceHeaderDTO) Implements IFormulationPrices.GetFormulationPricesPossibilities
        ' Filtering, ordering and paging are all done by the helper; each RndvPc row is mapped to
        ' a header DTO by the price assembler.
        Return DynamicQueryHelper.GetHeaders(Of RndvPc, PriceHeaderDTO)(aTaskFilters, ModelAssemblers.PriceAssembler.RndvPc_HeaderDto, aOrderBy, aSkip, aTake)
    End Function

    ''' <summary>
    ''' The distinct materials of several roots, merged under their MA as for one root.
    ''' </summary>
    Private Function GetDistinctMaterials(aMaterials As List(Of FormulationMaterialDTO)) As Dictionary(Of Decimal, List(Of FormulationMaterialDTO))
        Dim lResult As New Dictionary(Of Decimal, List(Of FormulationMaterialDTO))
        ' One cache is shared by all the roots, so the MA of each specification and version pair
        ' is queried at most once for the whole list.
        Dim lCache As New Dictionary(Of ValueTuple(Of Decimal, Decimal), Decimal)
        For Each lMaterial In aMaterials
            For Each lItem In GetDistinctMaterials(Of FormulationMaterialDTO)(lMaterial, lCache)
                ' Nodes from different roots that share an MA end up in one list, so a single
                ' price lookup serves them all.
                If lResult.ContainsKey(lItem.Key) Then
                    lResult(lItem.Key).AddRange(lItem.Value)
                Else
                    lResult.Add(lItem.Key, lItem.Value)
                End If
            Next
        Next
        Return lResult
    End Function

    ''' <summary>
    ''' For each requested price (type, plant, dynamic), one price per material: the price book
    ''' entry of the material's MA in force on aEffectiveDate, else an empty price (ID 0) that
    ''' keeps the price and discount the same material had in aSyncMaterial's tree.
    ''' </summary>
    Private Function GetPrices(Of T)(aDistinctMaterials As Dictionary(Of Decimal, List(Of T)),
                                     aEffectiveDate As DateTimeOffset,
                                     aPriceTypes As List(Of Tuple(Of Decimal, Decimal, Boolean)),
                                     aSyncMaterial As FormulationMaterialDTO) As Dictionary(Of Tuple(Of Decimal, Decimal, Boolean), List(Of FormulationPriceDTO))
        Dim lResult As New Dictionary(Of Tuple(Of Decimal, Decimal, Boolean), List(Of FormulationPriceDTO))
        Dim lMaterialIds = aDistinctMaterials.Keys.ToList()
        ' Only the price type ids go into the database filter. Plant and dynamic flag are matched
        ' later, in memory, against each built price.
        Dim lPriceTypes = aPriceTypes.Select(Function(aTuple) aTuple.Item1).ToList()
        ' Keeps entries whose effective window contains the date; a missing EFFECTIVE_TILL counts
        ' as open-ended. Example: entries starting on day 1 and day 10 with no end, queried for
        ' day 12, both qualify and are requested newest first.
        Dim lPcs = (From lPc In Session.Context.RndvPc.Include(Function(aPc) aPc.RndvPcTypes)
                    Where lPc.OBJECT_TYPE = "RndvMaterial" AndAlso lPc.OBJ_UNIQUE_ID.HasValue AndAlso lMaterialIds.Contains(lPc.OBJ_UNIQUE_ID.Value) AndAlso lPriceTypes.Contains(lPc.PRICE_TYPE) AndAlso lPc.EFFECTIVE_FROM.HasValue AndAlso
                          lPc.EFFECTIVE_FROM <= aEffectiveDate AndAlso (Not lPc.EFFECTIVE_TILL.HasValue OrElse lPc.EFFECTIVE_TILL >= aEffectiveDate)
                    Order By lPc.EFFECTIVE_FROM Descending
                    Group By lKey = lPc.OBJ_UNIQUE_ID.Value Into lGroup = Group
                    Select MaterialId = lKey, Prices = lGroup).ToList()

        ' The plant of a price is the context key whose detail row is of the plant location type.
        Dim lContexts As List(Of Decimal?) = lPcs.SelectMany(Function(aGroup) aGroup.Prices).Select(Function(lPrice) lPrice.CONTEXT).Distinct().ToList()
        ' For each context used by a found price, takes the SEQ of its detail row with KEY_TP 2
        ' and KEY_ID equal to the plant location type. That SEQ tells which CONTEXT_KEYn column
        ' holds the plant. A context must resolve to a single SEQ for ToDictionary to accept it.
        Dim lContextKeys = (From lContextKey In Session.Context.RndvContextDetails
                            Where lContexts.Contains(lContextKey.CONTEXT) AndAlso lContextKey.KEY_TP = 2D AndAlso lContextKey.KEY_ID = PlantLoType
                            Select Context = lContextKey.CONTEXT, Sequence = lContextKey.SEQ).Distinct().ToList().ToDictionary(Function(aItem) aItem.Context, Function(aItem) aItem.Sequence)

        For Each lMats In aDistinctMaterials
            ' The price book entries found for this MA, across all requested types and plants.
            Dim lMatPrices = lPcs.Where(Function(aItems) aItems.MaterialId = lMats.Key).SelectMany(Function(aItems) aItems.Prices).ToList()
            Dim lPrices As New List(Of FormulationPriceDTO)
            For Each lPc In lMatPrices
                Dim lPrice = ModelAssemblers.FormulationPriceAssembler.RndvPc_FormulationPriceDtoCompiled(lPc)
                ' 0 when the price has no context or its context has no plant detail row.
                Dim lSeq = If(lPc.CONTEXT.HasValue AndAlso lContextKeys.ContainsKey(lPc.CONTEXT.Value), lContextKeys(lPc.CONTEXT.Value), 0D)
                ' Example: SEQ 3 takes CONTEXT_KEY3 as the plant short description. A SEQ of 0 or
                ' above 5 gives "", which GetPlantLO turns into plant 0.
                lPrice.PlantContext = If(lSeq = 1, lPc.CONTEXT_KEY1, If(lSeq = 2, lPc.CONTEXT_KEY2, If(lSeq = 3, lPc.CONTEXT_KEY3, If(lSeq = 4, lPc.CONTEXT_KEY4, If(lSeq = 5, lPc.CONTEXT_KEY5, "")))))
                ' One location query per price; the plant short description becomes a plant
                ' location id, so it can be compared with requested plants.
                lPrice.PlantLO = GetPlantLO(lPrice.PlantContext)
                lPrices.Add(lPrice)
            Next

            For Each lPriceType In aPriceTypes
                ' Takes the first entry whose type and resolved plant equal the request. An entry
                ' without a plant has PlantLO 0 and so only answers a request for plant 0.
                Dim lTypePrice = lPrices.FirstOrDefault(Function(lPrice) lPrice.PriceType = lPriceType.Item1 AndAlso lPrice.PlantLO = lPriceType.Item2)
                For Each lMat In lMats.Value
                    ' T has no constraint in this method, so the property is read late-bound
                    ' through CObj. Any T passed in must expose MaterialUniqueID at run time.
                    Dim lMaterialUniqueId As Decimal = CObj(lMat).MaterialUniqueID
                    Dim lNewPrice As FormulationPriceDTO
                    If lTypePrice IsNot Nothing Then
                        ' Each node gets its own copy. Setting MaterialUniqueID below on a shared
                        ' instance would otherwise overwrite the other nodes' values.
                        lNewPrice = DeepCopy.Copy(lTypePrice)
                    Else
                        ' No book entry is in force, so an empty price with ID 0 is made. The node
                        ' with the same unique id in the sync tree supplies price and discount,
                        ' when it has one.
                        lNewPrice = InitPriceToDefault(lPriceType.Item1, lPriceType.Item2)
                        Dim lSyncPrice = FindSyncPrice(aSyncMaterial, lMaterialUniqueId, lPriceType)
                        If lSyncPrice IsNot Nothing Then
                            lNewPrice.Price = lSyncPrice.Price
                            lNewPrice.Discount = lSyncPrice.Discount
                        End If
                    End If
                    ' In both branches PlantLO equals the requested plant, so a dynamic request
                    ' gets that plant as its DynamicPlant.
                    If lPriceType.Item3 Then
                        lNewPrice.IsDynamic = True
                        lNewPrice.DynamicPlant = lNewPrice.PlantLO
                    End If
                    lNewPrice.MaterialUniqueID = lMaterialUniqueId
                    ' The key is the whole tuple, so the same type and plant requested both
                    ' dynamic and non-dynamic get separate lists.
                    If Not lResult.ContainsKey(lPriceType) Then lResult.Add(lPriceType, New List(Of FormulationPriceDTO))
                    lResult(lPriceType).Add(lNewPrice)
                Next
            Next
        Next

        ' Every requested price type has its list, also when there is no material.
        For Each lPriceType In aPriceTypes
            If Not lResult.ContainsKey(lPriceType) Then lResult.Add(lPriceType, New List(Of FormulationPriceDTO))
        Next
        Return lResult
    End Function

    ''' <summary>
    ''' The price of that type and plant the material with this unique id has in the sync tree.
    ''' </summary>
    Private Function FindSyncPrice(aSyncMaterial As FormulationMaterialDTO, aMaterialUniqueId As Decimal, aPriceType As Tuple(Of Decimal, Decimal, Boolean)) As FormulationPriceDTO
        If aSyncMaterial Is Nothing Then Return Nothing
        ' Once a node with this unique id is found, the search stops there even if it has no
        ' matching price; its children are not searched.
        If aSyncMaterial.MaterialUniqueID = aMaterialUniqueId Then
            ' Prices may be Nothing, in which case no price is found. The plant is compared as
            ' DynamicPlant for dynamic prices and PlantLO otherwise.
            Return aSyncMaterial.Prices?.FirstOrDefault(Function(aPrice) aPrice.PriceType = aPriceType.Item1 AndAlso
                                                           If(aPrice.IsDynamic, aPrice.DynamicPlant, aPrice.PlantLO) = aPriceType.Item2)
        End If
        ' Depth-first search: the first child subtree that returns a price wins.
        For Each lChild In aSyncMaterial.Children
            Dim lPrice = FindSyncPrice(lChild, aMaterialUniqueId, aPriceType)
            If lPrice IsNot Nothing Then Return lPrice
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The plant location of that short description; 0 for none or an unknown plant.
    ''' </summary>
    Private Function GetPlantLO(aPlantShortDesc As String) As Decimal
        If String.IsNullOrEmpty(aPlantShortDesc) Then Return 0
        ' Limited to plant-type locations, so a location of another type with the same short
        ' description is never chosen. FirstOrDefault gives 0 when nothing matches.
        Return Session.Context.RndvLo.Where(Function(lLo) lLo.LO_TYPE = PlantLoType AndAlso lLo.SHORT_DESC = aPlantShortDesc).Select(Function(lLo) lLo.LO).FirstOrDefault()
    End Function

#Region "Prices in Specifications"

    ''' <summary>
    ''' Loads prices for existing specification with all material childs and spec childs.
    ''' </summary>
    ''' <param name="aMaterial"></param>
    ''' <param name="aSelectedItemsList"></param>
    ''' <returns></returns>
    Public Function LoadPricesForSpecs(aMaterial As MaterialWithChildsDTO, aSelectedItemsList As List(Of PriceHeaderDTO)) As List(Of List(Of FormulationPriceDTO)) Implements IFormulationPrices.LoadPricesForSpecs
        Dim lFinalObject As New List(Of List(Of FormulationPriceDTO))

        ' Uses today's date unless the specification below supplies a different effective date.
        Dim lCurEffectiveDate As DateTimeOffset = DateTimeOffset.Now.Date
        Dim lCurSp = Session.Context.RndvSp.SingleOrDefault(Function(s) s.SP = aMaterial.Specification AndAlso
                                                                s.SP_VERSION = aMaterial.SpecificationVersion)

        ' Only an inactive specification with an EFFECTIVE_FROM moves the date. An active
        ' specification, or one not found, keeps today.
        If lCurSp IsNot Nothing AndAlso lCurSp.ACTIVE <> NullableBool.yes AndAlso lCurSp.EFFECTIVE_FROM IsNot Nothing Then
            lCurEffectiveDate = lCurSp.EFFECTIVE_FROM.Value.Date
        End If

        ' Each selected header becomes a non-dynamic price key made from its type and plant.
        Dim lPriceTypes As List(Of Tuple(Of Decimal, Decimal, Boolean)) = aSelectedItemsList.Select(Function(aPrice) New Tuple(Of Decimal, Decimal, Boolean)(aPrice.PriceType, aPrice.PlantLO, False)).ToList()
        Dim lDistinctMaterials As Dictionary(Of Decimal, List(Of MaterialWithChildsDTO)) = GetDistinctMaterials(aMaterial)
        ' No sync tree is passed, so prices missing from the price book stay empty.
        Dim lSelectedPrices As Dictionary(Of Tuple(Of Decimal, Decimal, Boolean), List(Of FormulationPriceDTO)) = GetPrices(lDistinctMaterials, lCurEffectiveDate, lPriceTypes, Nothing)

        For Each lPriceHeader In aSelectedItemsList
            ' Tuple compares by value, so a newly built key finds the list GetPrices made.
            ' GetPrices creates a list for every requested key, so this lookup always finds one.
            Dim lPriceForSave As List(Of FormulationPriceDTO) = lSelectedPrices(New Tuple(Of Decimal, Decimal, Boolean)(lPriceHeader.PriceType, lPriceHeader.PlantLO, False))
            ' Quantities are calculated into the fetched list in place. The outer list follows the
            ' order of aSelectedItemsList.
            QuantityCalculator.CalculatePriceQuantities(lPriceHeader, aMaterial, Nothing, lPriceForSave)
            lFinalObject.Add(lPriceForSave)
        Next

        Return lFinalObject
    End Function

    ''' <summary>
    ''' All roots share one MA cache and are priced in one pass. No sync tree is used, so missing
    ''' prices stay empty.
    ''' </summary>
    Public Sub BuildPrices(aMaterials As List(Of FormulationMaterialDTO), aEffectiveDate As DateTimeOffset, aPriceTypes As List(Of Tuple(Of Decimal, Decimal, Boolean))) Implements IFormulationPrices.BuildPrices

        Dim lDistinctMaterials As Dictionary(Of Decimal, List(Of FormulationMaterialDTO)) = GetDistinctMaterials(aMaterials)
        Dim lFetchedPrices As Dictionary(Of Tuple(Of Decimal, Decimal, Boolean), List(Of FormulationPriceDTO)) = GetPrices(lDistinctMaterials, aEffectiveDate, aPriceTypes, Nothing)

        MatchPricesWithMaterials(lDistinctMaterials, aPriceTypes, lFetchedPrices)

    End Sub

    ''' <summary>
    ''' Prices one tree. When aSyncMaterial is given, nodes without a price book entry keep the
    ''' price and discount of the node with the same unique id in that tree.
    ''' </summary>
    Public Sub BuildPrices(aMat As FormulationMaterialDTO,
                           aEffectiveDate As DateTimeOffset,
                           aPriceTypes As List(Of Tuple(Of Decimal, Decimal, Boolean)),
                           Optional aSyncMaterial As FormulationMaterialDTO = Nothing) Implements IFormulationPrices.BuildPrices

        Dim lDistinctMaterials As Dictionary(Of Decimal, List(Of FormulationMaterialDTO)) = GetDistinctMaterials(aMat)
        Dim lFetchedPrices As Dictionary(Of Tuple(Of Decimal, Decimal, Boolean), List(Of FormulationPriceDTO)) = GetPrices(lDistinctMaterials, aEffectiveDate, aPriceTypes, aSyncMaterial)

        MatchPricesWithMaterials(lDistinctMaterials, aPriceTypes, lFetchedPrices)

    End Sub

    ''' <summary>
    ''' Attaches each built price to its node. If the node already has a price of the same type and
    ''' plant, ReplacePrice decides which one remains; otherwise the price is added.
    ''' </summary>
    Private Sub MatchPricesWithMaterials(aDistinctMaterials As Dictionary(Of Decimal, List(Of FormulationMaterialDTO)),
                           aPriceTypes As List(Of Tuple(Of Decimal, Decimal, Boolean)),
                           aFetchedPrices As Dictionary(Of Tuple(Of Decimal, Decimal, Boolean), List(Of FormulationPriceDTO)))

        For Each lPriceType In aPriceTypes
            ' Every requested key has a list, because GetPrices adds an empty one when needed.
            Dim lPriceForSave As List(Of FormulationPriceDTO) = aFetchedPrices(lPriceType)

            For Each lMaterial In aDistinctMaterials
                Dim lMaterialList As List(Of FormulationMaterialDTO) = lMaterial.Value

                For Each lMat In lMaterialList
                    ' Single requires exactly one price per MaterialUniqueID in the list. Two
                    ' nodes sharing a unique id would make this throw.
                    Dim lPrice = lPriceForSave.Single(Function(aPrice) aPrice.MaterialUniqueID = lMat.MaterialUniqueID)
                    ' Links the price back to the node it now belongs to.
                    lPrice.MaterialObject = lMat

                    If Not lMat.Prices Is Nothing Then
                        'get prices with same plant/org and type
                        Dim lAlreadyExists = CheckIfPriceExists(lMat.Prices, lPrice)

                        If Not lAlreadyExists Is Nothing Then
                            ReplacePrice(lMat.Prices, lAlreadyExists, lPrice)
                        Else
                            lMat.Prices.Add(lPrice)
                        End If

                    Else
                        ' A node without a Prices list gets a new one holding just this price.
                        lMat.Prices = New List(Of FormulationPriceDTO)
                        lMat.Prices.Add(lPrice)
                    End If

                Next

            Next

        Next

    End Sub

    Private Function GetMaterialBySpec(aFormulationMaterial As FormulationMaterialDTO, aSpecID As Decimal) As FormulationMaterialDTO

        If aFormulationMaterial.Specification = aSpecID Then
            Return aFormulationMaterial
        ElseIf Not aFormulationMaterial.Children Is Nothing AndAlso aFormulationMaterial.Children.Count > 0 Then
            For Each lChild In aFormulationMaterial.Children
                Dim lMat As FormulationMaterialDTO = GetMaterialBySpec(lChild, aSpecID)
                If Not lMat Is Nothing Then Return lMat
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Maps the MA of each specification and version in the subtree to the nodes that carry it.
    ''' Example: a root whose spec gives MA 10 and two children whose specs both give MA 20 yield
    ''' {10: [root], 20: [child1, child2]}.
    ''' </summary>
    Private Function GetDistinctMaterials(Of T As IHasSpecificationAndChildMaterials(Of T))(aRootMaterial As IHasSpecificationAndChildMaterials(Of T), Optional aMaterialIdCache As Dictionary(Of ValueTuple(Of Decimal, Decimal), Decimal) = Nothing) As Dictionary(Of Decimal, List(Of T))
        Dim lDistinctMaterials As New Dictionary(Of Decimal, List(Of T))

        If aRootMaterial IsNot Nothing Then
            If aMaterialIdCache Is Nothing Then aMaterialIdCache = New Dictionary(Of ValueTuple(Of Decimal, Decimal), Decimal)
            ' Stays 0 when the specification is 0 or below, or has no context row; all such nodes
            ' are grouped under key 0.
            Dim lSpecItemId As Decimal = 0

            Dim lCacheKey As New ValueTuple(Of Decimal, Decimal)(aRootMaterial.Specification, aRootMaterial.SpecificationVersion)
            If aMaterialIdCache.ContainsKey(lCacheKey) Then
                lSpecItemId = aMaterialIdCache(lCacheKey)
            Else
                If aRootMaterial.Specification > 0 Then
                    lSpecItemId = Session.Context.RndvSpContext.Where(Function(lSpContext) lSpContext.SP = aRootMaterial.Specification AndAlso
                                                                             lSpContext.SP_VERSION = aRootMaterial.SpecificationVersion).Select(Function(lSpContext) lSpContext.MA).FirstOrDefault()
                End If

                ' Zero results are cached too, so a specification without an MA is not queried
                ' again.
                aMaterialIdCache.Add(lCacheKey, lSpecItemId)
            End If

            ' The root is always the first node in the list for its MA.
            lDistinctMaterials.Add(lSpecItemId, New List(Of T) From {aRootMaterial})

            If Not aRootMaterial.Children Is Nothing AndAlso aRootMaterial.Children.Any() Then
                For Each lChild In aRootMaterial.Children
                    ' The cache is passed down, so the whole tree shares one set of MA lookups.
                    Dim lChildDistinctMaterials As Dictionary(Of Decimal, List(Of T)) = GetDistinctMaterials(Of T)(lChild, aMaterialIdCache)

                    For Each lChildItem In lChildDistinctMaterials
                        If lDistinctMaterials.ContainsKey(lChildItem.Key) Then
                            lDistinctMaterials(lChildItem.Key).AddRange(lChildItem.Value)
                        Else
                            lDistinctMaterials.Add(lChildItem.Key, lChildItem.Value)
                        End If
                    Next
                Next
            End If
        End If

        Return lDistinctMaterials
    End Function

    Private Function CheckIfPriceExists(aPrices As List(Of FormulationPriceDTO), aPrice As FormulationPriceDTO) As FormulationPriceDTO
        ' The plant used for matching is DynamicPlant for a dynamic price and PlantLO otherwise.
        Dim lPriceToCheckPlant As Decimal? = If(aPrice.IsDynamic, aPrice.DynamicPlant, aPrice.PlantLO)

        For Each lExistingPrice In aPrices
            Dim lCurPricePlant As Decimal? = If(lExistingPrice.IsDynamic, lExistingPrice.DynamicPlant, lExistingPrice.PlantLO)

            ' Returns the first existing price with the same type and the same plant. When either
            ' plant has no value, nothing matches.
            If lExistingPrice.PriceType = aPrice.PriceType AndAlso
                    lPriceToCheckPlant.HasValue And
                    lCurPricePlant.HasValue AndAlso
                    lPriceToCheckPlant = lCurPricePlant Then
                Return lExistingPrice
            End If

        Next

        Return Nothing
    End Function

    Private Function InitPriceToDefault(aPriceType As Decimal, aPricePlant As Decimal) As FormulationPriceDTO
        ' ID 0 marks a price that did not come from the price book. Price, discount, contributed
        ' and rolled-up values start empty.
        Dim lNewPrice As New FormulationPriceDTO With {
                .PriceType = aPriceType,
                .PlantLO = aPricePlant,
                .ID = 0,
                .Price = Nothing,
                .Discount = Nothing,
                .ContributedPrice = Nothing,
                .RolledupPrice = Nothing
            }

        ' The description is filled only if the price type row exists; otherwise it stays unset.
        Dim lPriceTypeFromDb As RndvPcTypes = Session.Context.RndvPcTypes.FindFast(Session.Context, aPriceType)

        If Not lPriceTypeFromDb Is Nothing Then
            lNewPrice.PriceTypeDescription = lPriceTypeFromDb.DESCRIPTION
        End If

        Return lNewPrice
    End Function

    ''' <summary>
    ''' Prefers non-dynamic prices. If there are 2 non-dynamic or dynamic prices, buffs it.
    ''' </summary>
    ''' <param name="aPrices"></param>
    ''' <param name="aSamePrice"></param>
    ''' <param name="aPriceToAdd"></param>
    Private Sub ReplacePrice(aPrices As List(Of FormulationPriceDTO), aSamePrice As FormulationPriceDTO, aPriceToAdd As FormulationPriceDTO)
        ' A new non-dynamic price replacing a dynamic one takes over its dynamic flag and plant,
        ' and keeps its position in the list.
        If Not aPriceToAdd.IsDynamic AndAlso aSamePrice.IsDynamic Then
            aPriceToAdd.IsDynamic = True
            aPriceToAdd.DynamicPlant = aSamePrice.DynamicPlant
            aPrices(aPrices.IndexOf(aSamePrice)) = aPriceToAdd
        ElseIf aPriceToAdd.IsDynamic AndAlso aSamePrice.IsDynamic AndAlso aSamePrice.PriceType <> aPriceToAdd.PriceType Then
            If aPrices.IndexOf(aPriceToAdd) < 0 Then aPrices.Add(aPriceToAdd)
            If aPrices.IndexOf(aSamePrice) < 0 Then aPrices.Add(aSamePrice)
        Else
            ' In every other case, the new price takes the old one's slot in the list.
            aPrices(aPrices.IndexOf(aSamePrice)) = aPriceToAdd
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Retrieves the corresponding plant from formulation price. The property is decided by wether the formulation price is dynamic or not.
    ''' </summary>
    ''' <param name="aFormulationPrice">Formulation price from which to retrieve the plant.</param>
    ''' <returns>Decimal value representing the plant from Formulation Price.</returns>
    Private Function GetPlantForPrice(aFormulationPrice As FormulationPriceDTO) As Decimal
        ' Chooses DynamicPlant for dynamic prices and PlantLO otherwise. A missing value converts
        ' to 0.
        Return Convert.ToDecimal(If(aFormulationPrice.IsDynamic, aFormulationPrice.DynamicPlant, aFormulationPrice.PlantLO), CultureInfo.InvariantCulture)
    End Function

    Public Sub SaveOrUpdate(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO) Implements IFormulationPrices.SaveOrUpdate
        Dim lModifiedPrices As New List(Of Decimal)
        Dim lAddedPrices As New List(Of Decimal)
        ' Starts as every existing row of the material. Each row matched by a DTO price is taken
        ' out, and whatever is left at the end is removed.
        Dim lDeletedPrices As List(Of RndvFmMatPrice) = aMaterialFromDb.RndvFmMatPrice.ToList()

        'prices added from ui
        Dim lModifiedFromUiPrices = Session.Context.ChangeTracker.Entries(Of RndvFmMatPrice).Where(Function(x) x.State = EntityState.Added _
                                                    AndAlso x.Entity.MAT_UNIQUE_ID = aMaterialFromDb.UNIQUE_ID _
                                                    AndAlso x.Entity.RQ = aMaterialFromDb.RQ _
                                                    AndAlso Not lDeletedPrices.Contains(x.Entity)).Select(Function(x) x.Entity).ToList()

        ' Rows already added in the change tracker for this material and request are also
        ' candidates. A repeated save then updates them instead of adding duplicates.
        If lModifiedFromUiPrices IsNot Nothing AndAlso lModifiedFromUiPrices.Any() Then lDeletedPrices.AddRange(lModifiedFromUiPrices)

        If aMaterialDTO.Prices IsNot Nothing Then
            For Each lFormulationPriceDTO In aMaterialDTO.Prices
                Dim lPriceFromDb As RndvFmMatPrice = Nothing
                ' Candidates are narrowed to the material's request and to the unique id carried
                ' by the price itself.
                Dim lPricesWithSameType As List(Of RndvFmMatPrice) = lDeletedPrices.Where(Function(x) x.RQ = aMaterialDTO.Request _
                                                                                            AndAlso x.MAT_UNIQUE_ID = lFormulationPriceDTO.MaterialUniqueID).ToList()

                If lPricesWithSameType.Count > 0 Then
                    Dim plant = GetPlantForPrice(lFormulationPriceDTO)
                    ' A row matches when its LO equals the price's plant and its price type
                    ' matches.
                    lPriceFromDb = lPricesWithSameType.FirstOrDefault(Function(x) x.LO = plant _
                                                                       AndAlso x.PC_TYPE_ID = lFormulationPriceDTO.PriceType)
                End If

                If Not lPriceFromDb Is Nothing Then
                    ' Taking the row out of the list means no later DTO price can match it again,
                    ' and it will not be deleted.
                    Update(lPriceFromDb, lFormulationPriceDTO)
                    lDeletedPrices.Remove(lPriceFromDb)
                Else
                    ' The new row is keyed by the material's own unique id, not by the price's
                    ' MaterialUniqueID.
                    Save(aMaterialDTO.Request, aMaterialDTO.MaterialUniqueID, lFormulationPriceDTO)

                End If

            Next

        End If

        For Each lDeleted In lDeletedPrices
            ' Rows added in this session are removed from the context set. Existing rows are
            ' removed from the material's collection.
            If lModifiedFromUiPrices.Contains(lDeleted) Then
                Session.Context.RndvFmMatPrice.Remove(lDeleted)
            Else
                aMaterialFromDb.RndvFmMatPrice.Remove(lDeleted)
            End If
        Next

    End Sub

    Private Sub SetWhatIfRequired(ByRef aPriceFromDb As RndvFmMatPrice, aPriceDTO As FormulationPriceDTO)

        ' Audit details are written only when the stored price differs from the new one. This is
        ' why Update calls this method before overwriting PRICE.
        If aPriceFromDb.PRICE <> aPriceDTO.Price Then
            aPriceFromDb.WHAT = What.Updated.GetDescription()

            Dim lPivotDescriptionDict As New Dictionary(Of String, Object)
            Dim lType As RndvPcTypes = Session.Context.RndvPcTypes.FindFast(Session.Context, aPriceFromDb.PC_TYPE_ID)
            Dim lLoFromDb As RndvLo = Session.Context.RndvLo.FindFast(Session.Context, aPriceFromDb.LO)
            ' "-" stands in the audit text when the plant location cannot be found.
            Dim lLoDescription As String = "-"

            If Not lLoFromDb Is Nothing Then
                lLoDescription = lLoFromDb.SHORT_DESC
            End If

            ' The price type row is expected to exist; its description and the plant short
            ' description go into the audit pivot values.
            lPivotDescriptionDict.Add("PRICE_TYPE", lType.DESCRIPTION)
            lPivotDescriptionDict.Add("PRICE_PLANT", lLoDescription)

            aPriceFromDb.SetAuditWhatDescription(aPriceFromDb.WHAT, Session, Nothing, lPivotDescriptionDict)
        End If

    End Sub

    ''' <summary>
    ''' Performs an Update on the FormulationPrice.
    ''' </summary>
    ''' <param name="aFormulationPriceFromDb">Is the price which will be updated.</param>
    ''' <param name="aFormulationPriceDTO">The price from which the values for the update will be taken.</param>
    Public Sub Update(ByVal aFormulationPriceFromDb As RndvFmMatPrice, aFormulationPriceDTO As FormulationPriceDTO) Implements IFormulationPrices.Update
        ' Must run before PRICE is assigned, because it compares the old value with the new one.
        SetWhatIfRequired(aFormulationPriceFromDb, aFormulationPriceDTO)

        ' Only plant, price, contributed price and rolled-up price are written. The discount is
        ' not copied to the row.
        aFormulationPriceFromDb.LO = GetPlantForPrice(aFormulationPriceDTO)
        aFormulationPriceFromDb.PRICE = aFormulationPriceDTO.Price
        aFormulationPriceFromDb.CONTRIBUTED_PRICE = aFormulationPriceDTO.ContributedPrice
        aFormulationPriceFromDb.ROLLEDUP_PRICE = aFormulationPriceDTO.RolledupPrice
    End Sub

    ''' <summary>
    ''' Performs an Save on the FormulationPrice.
    ''' </summary>
    ''' <param name="aRequestId">The request id.</param>
    ''' <param name="aMaterialUniqueId">The material unique id.</param>
    ''' <param name="aFormulationPriceDTO">The price from which the values for the create will be taken.</param>
    Public Sub Save(aRequestId As Decimal, aMaterialUniqueId As Decimal, aFormulationPriceDTO As FormulationPriceDTO) Implements IFormulationPrices.Save
        ' Mapped from the DTO first; plant, request and material are then set explicitly. The row
        ' is only added to the context here; nothing in this method commits it.
        Dim lCreateFormulationPrice As New RndvFmMatPrice
        CustomMapper.Map(aFormulationPriceDTO, lCreateFormulationPrice)
        lCreateFormulationPrice.LO = GetPlantForPrice(aFormulationPriceDTO)
        lCreateFormulationPrice.RQ = aRequestId
        lCreateFormulationPrice.MAT_UNIQUE_ID = aMaterialUniqueId
        lCreateFormulationPrice.LOG_HS = DefaultLogHs()
        Session.Context.RndvFmMatPrice.Add(lCreateFormulationPrice)

    End Sub

    ''' <summary>
    ''' Returns a List of formulation prices which form the given list of prices (aprices).
    ''' </summary>
    ''' <param name="aMaterialDTO"></param>
    ''' <param name="aPricesFromDb">If passed value is null, then an empty list is returned.</param>
    ''' <returns></returns>
    Public Function MapMaterialPrices(aMaterialDTO As FormulationMaterialDTO,
                                  aPricesFromDb As List(Of RndvFmMatPrice)) As List(Of FormulationPriceDTO) Implements IFormulationPrices.MapMaterialPrices

        Dim lFinalList As New List(Of FormulationPriceDTO)

        If aPricesFromDb Is Nothing Then aPricesFromDb = New List(Of RndvFmMatPrice)

        For Each lPriceFromDb In aPricesFromDb

            ' Starts with defaults: description "Standard", empty plant text and discount 0. The
            ' lookups below replace them when the referenced rows exist.
            Dim lPriceDTO As New FormulationPriceDTO With {
            .ID = lPriceFromDb.PC,
            .PriceType = lPriceFromDb.PC_TYPE_ID,
            .Price = lPriceFromDb.PRICE,
            .ContributedPrice = lPriceFromDb.CONTRIBUTED_PRICE,
            .RolledupPrice = lPriceFromDb.ROLLEDUP_PRICE,
            .MaterialUniqueID = aMaterialDTO.MaterialUniqueID,
            .PriceTypeDescription = "Standard",
            .PlantContext = String.Empty,
            .PlantLO = lPriceFromDb.LO,
            .Discount = 0D
        }

            ' LO 0 means the price has no plant, so the plant text stays empty.
            If Not lPriceFromDb.LO = 0D Then
                Dim lPlant As RndvLo = Session.Context.RndvLo.FindFast(Session.Context, lPriceFromDb.LO)

                If Not lPlant Is Nothing Then
                    lPriceDTO.PlantContext = lPlant.SHORT_DESC
                End If

            End If

            Dim lPriceType As RndvPcTypes = Session.Context.RndvPcTypes.FindFast(Session.Context, lPriceFromDb.PC_TYPE_ID)

            If Not lPriceType Is Nothing Then
                lPriceDTO.PriceTypeDescription = lPriceType.DESCRIPTION
            End If

            ' The discount is read from the price book entry whose key equals the row's PC.
            Dim lType As RndvPc = Session.Context.RndvPc.FindFast(Session.Context, lPriceFromDb.PC)
            If Not lType Is Nothing Then
                lPriceDTO.Discount = lType.DISCOUNT
            End If

            ' Links the DTO to its material, as MatchPricesWithMaterials does for built prices.
            lPriceDTO.MaterialObject = aMaterialDTO

            lFinalList.Add(lPriceDTO)
        Next

        Return lFinalList
    End Function

    Public Function DoComputations(aMaterialuniqueId As Decimal, aColumnIdentifier As String, aRq As RequestFullDTO) As List(Of FormulationPriceCalculationResultDTO) Implements IFormulationPrices.DoComputations
        Dim lResultList As New List(Of FormulationPriceCalculationResultDTO)

        ' Example: "Prices[5].Plant[12]" gives type 5, plant 12, non-dynamic.
        ' "Prices[5].Dynamic[12]" gives a dynamic price whose DynamicPlant is the BOM header
        ' location.
        If aColumnIdentifier.StartsWith("Prices") Then
            Dim lIsDynamic As Boolean = aColumnIdentifier.IndexOf("Dynamic") >= 0
            Dim lPlantKey As String = If(lIsDynamic, "Dynamic", cPlant)

            Dim lPriceTypeId As Decimal = Convert.ToDecimal(aColumnIdentifier.Split(".")(0).ToString.Replace("Prices[", String.Empty).Replace("]", String.Empty))
            Dim lPlantLoId As Decimal = Convert.ToDecimal(aColumnIdentifier.Split(".")(1).ToString.Replace(lPlantKey & "[", String.Empty).Replace("]", String.Empty))

            Dim lPriceIdentifier As New FormulationPriceIdentifier With {
                .PriceType = lPriceTypeId,
                .PlantLO = lPlantLoId,
                .IsDynamic = lIsDynamic,
                .DynamicPlant = If(lIsDynamic, aRq.FormulaWorkbench.FormulationBomHeader.Location, 0)
                }

            ' Recalculates only the price column that was edited, over the whole formulation tree,
            ' adding results to lResultList.
            QuantityCalculator.CalculatePriceQuantities(lPriceIdentifier, aRq.FormulaWorkbench.FormulationMaterial, lResultList)

        ElseIf aColumnIdentifier.StartsWith("Material.") AndAlso Not aRq.FormulaWorkbench.FormulationMaterial.Prices Is Nothing Then

            ' Editing a material column recalculates every price of the root material, one
            ' identifier per price.
            For Each lFormPrice In aRq.FormulaWorkbench.FormulationMaterial.Prices
                Dim lIdent As New FormulationPriceIdentifier

                ' Copies type, plant and dynamic settings from the price into a fresh identifier.
                lIdent = CustomMapper.Map(lFormPrice, lIdent)

                QuantityCalculator.CalculatePriceQuantities(lIdent,
                                                   aRq.FormulaWorkbench.FormulationMaterial,
                                                   lResultList)
            Next


        End If

        Return lResultList
    End Function

End Class

' Attaches date-effective prices to formulation builder rows. Rows are grouped by the material
' context found through their SP and SP version. Price records valid on a given date are then
' loaded once for all those materials, and each price's plant is read from whichever context key
' slot the context details mark as the plant slot. For every requested price type and plant, a
' matching price or an empty default is produced per row and tagged with that row's id.
' BuildPrices then merges these into each row's Prices list, replacing an entry with the same
' price type and plant.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports System.Runtime.CompilerServices
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports System.Data.Entity
Imports RnD.Common.Enums

Public Class TempBuilderPrices
    Private ReadOnly mSession As ISession(Of RnDConnection)
    ''' <summary>
    ''' -1 means the plant LO type has not been looked up yet. Once read, the value stays cached for
    ''' this instance, including 0 when no LO type has the description Plant.
    ''' </summary>
    Private mPlantLoType As Decimal = -1
    Private Const cPlant As String = "Plant"

    Public ReadOnly Property PlantLoType As Decimal
        Get
            If mPlantLoType = -1 Then
                mPlantLoType = (From lLoType In mSession.Context.RndvLoType Where lLoType.DESCRIPTION = cPlant Select lLoType.LO_TYPE).FirstOrDefault()
            End If
            Return mPlantLoType
        End Get
    End Property

    Public Sub New(aSession As ISession(Of RnDConnection))
        mSession = aSession
    End Sub

    ''' <summary>
    ''' Groups rows by material context (MA). For example, rows A and B with SP 10, version 1, and
    ''' row C with SP 0 cost one query for (10, 1); if it returns 500, the result is {500: [A, B],
    ''' 0: [C]}.
    ''' </summary>
    Private Function GetDistinctMaterials(aMaterials As List(Of FormulationBuilderRowDTO)) As Dictionary(Of Decimal, List(Of FormulationBuilderRowDTO))
        Dim lResult As New Dictionary(Of Decimal, List(Of FormulationBuilderRowDTO))
        If aMaterials.Count = 0 Then
            Return lResult
        End If
        ' Caches the context per (SP, SP version) so that repeated pairs are queried only once.
        Dim lContexts = New Dictionary(Of (SP As Decimal, SP_Version As Decimal), Decimal)
        For Each lMaterial As FormulationBuilderRowDTO In aMaterials
            Dim lContext As Decimal = Nothing
            If lContexts.TryGetValue((lMaterial.SP, lMaterial.SP_Version), lContext) Then
                'Do Nothing
            Else
                ' An SP of zero or less is never queried. Such rows, and rows whose SP has no
                ' context row, fall under key 0.
                If lMaterial.SP > 0 Then
                    lContext = (From lSpContext In mSession.Context.RndvSpContext Where lSpContext.SP = lMaterial.SP AndAlso lSpContext.SP_VERSION = lMaterial.SP_Version Select lSpContext.MA).FirstOrDefault()
                End If
                lContexts.Add((lMaterial.SP, lMaterial.SP_Version), lContext)
            End If
            Dim lMats As List(Of FormulationBuilderRowDTO) = Nothing
            If lResult.TryGetValue(lContext, lMats) Then
                lMats.Add(lMaterial)
            Else
                lResult.Add(lContext, New List(Of FormulationBuilderRowDTO)({lMaterial}))
            End If
        Next
        Return lResult
    End Function

    ''' <summary>
    ''' Returns the first price in the list with the same price type and the same effective plant,
    ''' where the effective plant is DynamicPlant for dynamic prices and PlantLO otherwise. Returns
    ''' Nothing when there is no such price.
    ''' </summary>
    Private Function CheckIfPriceExists(aPrices As List(Of FormulationPriceDTO), aPrice As FormulationPriceDTO) As FormulationPriceDTO
        Dim lPlant = If(aPrice.IsDynamic, aPrice.DynamicPlant, aPrice.PlantLO)
        For Each lContainPrice As FormulationPriceDTO In aPrices
            Dim lContainsPlant = If(lContainPrice.IsDynamic, lContainPrice.DynamicPlant, lContainPrice.PlantLO)
            ' Both plants must have values, so a price without a plant never matches.
            If lContainPrice.PriceType = aPrice.PriceType AndAlso lPlant.HasValue And lContainsPlant.HasValue AndAlso lPlant.Value = lContainsPlant.Value Then
                Return lContainPrice
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Puts aPriceToAdd at the position of aSamePrice. If the existing entry is dynamic and the new
    ''' one is not, the new one first takes over the dynamic flag and the dynamic plant.
    ''' </summary>
    Private Sub ReplacePrice(aPrices As List(Of FormulationPriceDTO), aSamePrice As FormulationPriceDTO, aPriceToAdd As FormulationPriceDTO)
        If aPriceToAdd.IsDynamic = False AndAlso aSamePrice.IsDynamic Then
            aPriceToAdd.IsDynamic = True
            aPriceToAdd.DynamicPlant = aSamePrice.DynamicPlant
            aPrices(aPrices.IndexOf(aSamePrice)) = aPriceToAdd
        ElseIf aPriceToAdd.IsDynamic AndAlso aSamePrice.IsDynamic AndAlso aPriceToAdd.PriceType <> aSamePrice.PriceType Then
            If aPrices.IndexOf(aPriceToAdd) < 0 Then aPrices.Add(aPriceToAdd)
            If aPrices.IndexOf(aSamePrice) < 0 Then aPrices.Add(aSamePrice)
        Else
            aPrices(aPrices.IndexOf(aSamePrice)) = aPriceToAdd
        End If
    End Sub

    ''' <summary>
    ''' Each price type tuple holds a price type, a plant LO and a dynamic flag. Every row receives
    ''' one price per tuple, either added or replacing a same-type, same-plant entry.
    ''' </summary>
    Public Sub BuildPrices(aMats As List(Of FormulationBuilderRowDTO),
                           aEffectiveDate As DateTimeOffset,
                           aPriceTypes As List(Of Tuple(Of Decimal, Decimal, Boolean)))

        Dim lDistinctMaterials = GetDistinctMaterials(aMats)
        Dim lPrices As Dictionary(Of Tuple(Of Decimal, Decimal, Boolean), List(Of FormulationPriceDTO)) = GetPrices(lDistinctMaterials, aEffectiveDate, aPriceTypes)
        For Each lPriceType In aPriceTypes
            ' GetPrices creates a key only while adding a price for at least one row, so this
            ' lookup needs aMats to be non-empty.
            Dim lFormulationPrices = lPrices(lPriceType)
            For Each lItem In lDistinctMaterials
                Dim lMats = lItem.Value
                For Each lMat In lMats
                    ' GetPrices stamps one price per row id and tuple. Single therefore throws if
                    ' two rows share an id or if no price carries the row's id.
                    Dim lPriceToAdd = lFormulationPrices.Single(Function(aPrice) aPrice.MaterialUniqueID = lMat.id)
                    If lMat.Prices Is Nothing Then
                        lMat.Prices = New List(Of FormulationPriceDTO)
                    End If
                    Dim lAdded = CheckIfPriceExists(lMat.Prices, lPriceToAdd)
                    If lAdded IsNot Nothing Then
                        ReplacePrice(lMat.Prices, lAdded, lPriceToAdd)
                    Else
                        lMat.Prices.Add(lPriceToAdd)
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Resolves a plant short description to its LO among LOs of the plant type. Returns 0 for an
    ''' empty description or when nothing matches.
    ''' </summary>
    Private Function GetPlantLO(aPlantShortDesc As String) As Decimal
        If String.IsNullOrEmpty(aPlantShortDesc) Then
            Return 0
        End If
        ' Entities already loaded in the context are searched first. The database is queried only
        ' when none of them match.
        Dim lPlantLo = mSession.Context.RndvLo.Local.Where(Function(lLo) lLo.LO_TYPE = PlantLoType AndAlso lLo.SHORT_DESC = aPlantShortDesc).Select(Function(lLo) lLo.LO).FirstOrDefault()
        If lPlantLo = 0 Then
            lPlantLo = (From lLo In mSession.Context.RndvLo Where lLo.LO_TYPE = PlantLoType AndAlso lLo.SHORT_DESC = aPlantShortDesc Select lLo.LO).FirstOrDefault()
        End If
        Return lPlantLo
    End Function

    ''' <summary>
    ''' Builds a placeholder with ID 0 and no price values for a type and plant that have no valid
    ''' price record. The type description is filled only when the price type is found.
    ''' </summary>
    Private Function InitPriceToDefault(aPriceType As Decimal, aPricePlant As Decimal) As FormulationPriceDTO
        Dim lPrice As New FormulationPriceDTO() With {.PriceType = aPriceType, .PlantLO = aPricePlant, .ID = 0, .Price = Nothing, .Discount = Nothing, .ContributedPrice = Nothing, .RolledupPrice = Nothing}
        Dim lPriceTypeCombo = mSession.Context.RndvPcTypes.FindFast(mSession.Context, aPriceType)
        If lPriceTypeCombo IsNot Nothing Then
            lPrice.PriceTypeDescription = lPriceTypeCombo.DESCRIPTION
        End If
        Return lPrice
    End Function

    ''' <summary>
    ''' Returns, per price type tuple, one price for each row across all context groups, each
    ''' stamped with that row's id.
    ''' </summary>
    Private Function GetPrices(aDistinctMaterials As Dictionary(Of Decimal, List(Of FormulationBuilderRowDTO)),
                               aEffectiveDate As DateTimeOffset,
                               aPriceTypes As List(Of Tuple(Of Decimal, Decimal, Boolean))) As Dictionary(Of Tuple(Of Decimal, Decimal, Boolean), List(Of FormulationPriceDTO))

        Dim lResult As New Dictionary(Of Tuple(Of Decimal, Decimal, Boolean), List(Of FormulationPriceDTO))
        Dim lContextKeyTps = aDistinctMaterials.Keys.ToList()
        Dim lPriceTypes = aPriceTypes.Select(Function(aTuple) aTuple.Item1).ToList()
        ' Loads material prices whose EFFECTIVE_FROM is on or before the date and whose
        ' EFFECTIVE_TILL is absent or on or after it. They are sorted newest-first before being
        ' grouped per material.
        Dim lPcs = (From lPc In mSession.Context.RndvPc.Include(Function(aPc) aPc.RndvPcTypes)
                    Where lPc.OBJECT_TYPE = "RndvMaterial" AndAlso lPc.OBJ_UNIQUE_ID.HasValue AndAlso lContextKeyTps.Contains(lPc.OBJ_UNIQUE_ID.Value) AndAlso lPriceTypes.Contains(lPc.PRICE_TYPE) AndAlso lPc.EFFECTIVE_FROM.HasValue AndAlso
                          lPc.EFFECTIVE_FROM <= aEffectiveDate AndAlso (Not lPc.EFFECTIVE_TILL.HasValue OrElse lPc.EFFECTIVE_TILL >= aEffectiveDate)
                    Order By lPc.EFFECTIVE_FROM Descending
                    Group By lKey = lPc.OBJ_UNIQUE_ID.Value Into lGroup = Group
                    Select MaterialId = lKey, Prices = lGroup).ToList()

        Dim lContexts As List(Of Decimal?) = lPcs.SelectMany(Function(aGroup) aGroup.Prices).Select(Function(lPrice) lPrice.CONTEXT).Distinct().ToList()

        ' Context detail rows with KEY_TP 2 and the plant LO type as KEY_ID give, per context, the
        ' SEQ of the context key slot that holds the plant.
        Dim lPcsKeys = From lContextKey In mSession.Context.RndvContextDetails Where lContexts.Contains(lContextKey.CONTEXT) AndAlso lContextKey.KEY_TP = CDec(2) AndAlso lContextKey.KEY_ID = PlantLoType Select lContextKey
        Dim lContextKeys = (From lContextKey In lPcsKeys Select Context = lContextKey.CONTEXT, Sequence = lContextKey.SEQ).Distinct().ToDictionary(Function(aItem) aItem.Context, Function(aItem) aItem.Sequence)
        ' Context 0 maps to sequence 0, which selects no key slot and yields an empty plant
        ' context.
        lContextKeys.Add(0, 0)

        For Each lMats In aDistinctMaterials
            Dim lPcsGroup = lPcs.FirstOrDefault(Function(aItems) aItems.MaterialId = lMats.Key)
            Dim lMatPrices = lPcsGroup?.Prices
            Dim lPrices = If(lMatPrices Is Nothing, Nothing, lMatPrices.Select(FormulationPriceAssembler.RndvPc_FormulationPriceDtoCompiled).ToList())

            ' A material with no valid prices gets an empty list, so every price type falls back
            ' to a default.
            If lPrices Is Nothing Then
                lPrices = New List(Of FormulationPriceDTO)()
                lMatPrices = New List(Of RndvPc)()
            End If

            For Each lPrice In lPrices
                ' Links the DTO back to its source record by PC so that its context keys can be
                ' read.
                Dim lPcItems = lMatPrices.Where(Function(lPc) lPc.PC = lPrice.ID)
                Dim lContext = From lPc In lPcItems Select lPc, lPlantKeySeq = If(lContextKeys.ContainsKey(lPc.CONTEXT.Value), lContextKeys(lPc.CONTEXT.Value), 0)
                ' For example, if context 7 has the plant at SEQ 3, a price with CONTEXT 7 takes
                ' CONTEXT_KEY3 as its plant context. An unknown context or a sequence outside 1 to
                ' 5 gives an empty string, and GetPlantLO then returns 0.
                lPrice.PlantContext = lContext.Select(Function(a) If(a.lPlantKeySeq = 1, a.lPc.CONTEXT_KEY1, If(a.lPlantKeySeq = 2, a.lPc.CONTEXT_KEY2, If(a.lPlantKeySeq = 3, a.lPc.CONTEXT_KEY3, If(a.lPlantKeySeq = 4, a.lPc.CONTEXT_KEY4, If(a.lPlantKeySeq = 5, a.lPc.CONTEXT_KEY5, "")))))).FirstOrDefault()
                lPrice.PlantLO = GetPlantLO(lPrice.PlantContext)
            Next
            For Each lPriceType In aPriceTypes
                ' Picks the first price, in query order, that matches both the price type and the
                ' requested plant LO.
                Dim lTypePrice = lPrices.Where(Function(lPrice) lPrice.PriceType = lPriceType.Item1 AndAlso lPrice.PlantLO = lPriceType.Item2).FirstOrDefault()
                If lTypePrice Is Nothing Then
                    lTypePrice = InitPriceToDefault(lPriceType.Item1, lPriceType.Item2)
                End If
                ' For a dynamic tuple, the found or default price records its own PlantLO as the
                ' dynamic plant. CheckIfPriceExists later matches on that plant.
                If lPriceType.Item3 Then
                    lTypePrice.IsDynamic = True
                    lTypePrice.DynamicPlant = lTypePrice.PlantLO
                End If
                For Each lMat In lMats.Value
                    ' DeepCopy.Copy is called once per row, and the result is stamped with that
                    ' row's id, which BuildPrices uses to find it.
                    Dim lNewPrice = DeepCopy.Copy(lTypePrice)
                    lNewPrice.MaterialUniqueID = lMat.id
                    If lResult.ContainsKey(lPriceType) Then
                        lResult(lPriceType).Add(lNewPrice)
                    Else
                        lResult.Add(lPriceType, New List(Of FormulationPriceDTO)({lNewPrice}))
                    End If
                Next
            Next
        Next
        Return lResult
    End Function
End Class

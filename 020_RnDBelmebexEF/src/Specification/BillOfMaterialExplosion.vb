' Explodes a bill of material into a tree of item DTOs and works out its quantities and unit
' texts. Explode fills in the request parameters (unit, development flag, explosion date) from the
' specification record and calls the RndprBomTree procedure, which returns flat rows. It groups
' those rows by level, and ProcessBomTree builds the root from the BOM header. Each later level is
' then hung under the previous level's accessible items by matching parent key and path. A
' calculation strategy then fills in quantities, and units are translated down the tree.
' SetMainUnitAndQuantity is a separate path: it counts mass units on a header and its items in
' mUnitDic and picks the base quantity and unit from the most frequent one.
Imports System.Data.Entity
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.CalculationStrategy
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification

Public Class BillOfMaterialExplosion
    Inherits BusinessObject
    Implements IBillOfMaterialExplosion

#Region "Class Variables"

    ''' <summary>
    ''' Only units whose RndvUnit row has UNIT_TP equal to this value are counted in mUnitDic.
    ''' </summary>
    Private Const MASS_UNIT_TYPE As String = "mass"

    ''' <summary>
    ''' Count of occurrences per mass unit code. InitDictionaries replaces it on each
    ''' SetMainUnitAndQuantity call, and BuildUnitsDictionaries, GetMaxValueOfDictionary and
    ''' GetUnitFromDictionary all read or write it in that order.
    ''' </summary>
    Private Property mUnitDic As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

    Private mBomExplosionAssembler As BomExplosionAssembler

#End Region

#Region "Constructor"

    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Created on first use and then reused for every Map call on this instance.
    ''' </summary>
    Private ReadOnly Property BomExplosionAssembler As BomExplosionAssembler
        Get
            If mBomExplosionAssembler Is Nothing Then
                mBomExplosionAssembler = New BomExplosionAssembler
            End If
            Return mBomExplosionAssembler
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Changes the passed parameters object in place (Unit, IsDevelopment, ExplosionDate and
    ''' possibly SP_Version). Returns an empty DTO when the procedure yields no root row.
    ''' </summary>
    Function Explode(ByVal aBillOfMaterialKey As BillOfMaterialExplosionParametersDTO, Optional ByVal aAlternativeCalculationStrategy As IBoMExplosionQuantityCalculationStrategy = Nothing, Optional ByVal aAllowAnyExplosionDate As Boolean = False) As BillOfMaterialExplosionItemDTO Implements IBillOfMaterialExplosion.Explode

        ' The setting is changed on the shared session context and is not restored here, so it
        ' stays off for later work on that context.
        Session.Context.Configuration.AutoDetectChangesEnabled = False

        Dim lUnitPropertyHandler = New BusinessLayer.EF.Unit.UnitPropertyHandler(Session)
        ' The unit is normalised to its main property before it can become the base quantity unit
        ' further down.
        aBillOfMaterialKey.Unit = lUnitPropertyHandler.GetUnitMainProperty(aBillOfMaterialKey.Unit)

        If Not aAllowAnyExplosionDate Then
            ' Single requires SP and SP_Version to have values and exactly one matching
            ' specification row; otherwise it throws.
            Dim lSp = Session.Context.RndvSp.Single(Function(s) s.SP = aBillOfMaterialKey.SP.Value AndAlso s.SP_VERSION = aBillOfMaterialKey.SP_Version.Value)
            'if bom is in production get bom with FR specified in SP Attribute
            If lSp.ACTIVE = Common.Enums.NullableBool.True Then
                ' For an active specification the caller's ExplosionDate is kept as given. An
                ' inactive one is exploded as development data at its EFFECTIVE_FROM date, with
                ' the time part dropped.
                aBillOfMaterialKey.IsDevelopment = "0"
            Else 'otherwise get bom with effective from specified in SP attribute
                aBillOfMaterialKey.IsDevelopment = "1"
                aBillOfMaterialKey.ExplosionDate = lSp.EFFECTIVE_FROM.Value.Date
            End If
        Else
            aBillOfMaterialKey.IsDevelopment = "1"
            ' With any date allowed, the version is cleared, so the procedure receives no version
            ' and the caller's ExplosionDate (or now) is used.
            aBillOfMaterialKey.SP_Version = Nothing
        End If

        'explode bom by using procedure
        Dim lBomTreeFlatResult = Session.Context.RndprBomTree(aBillOfMaterialKey.SP, aBillOfMaterialKey.SP_Version, aBillOfMaterialKey.Location, aBillOfMaterialKey.Alternative, aBillOfMaterialKey.BomUsage, False, If(aBillOfMaterialKey.ExplosionDate.HasValue, aBillOfMaterialKey.ExplosionDate.Value.Date, DateTime.Now), aBillOfMaterialKey.IsDevelopment).ToList

        'sort result by bom level
        Dim lLevelOrderedExplosionResult = lBomTreeFlatResult.GroupBy(Function(i) i.BomLevel).ToDictionary(Function(i) i.Key, Function(i) i.ToList)

        'create final result
        Dim lFinalBomTree = ProcessBomTree(lLevelOrderedExplosionResult)
        ' Together with the check below, a missing root always ends in an empty DTO, so later code
        ' can use lFinalBomTree without a null test.
        If lFinalBomTree Is Nothing AndAlso Not aAlternativeCalculationStrategy Is Nothing Then
            Return New BillOfMaterialExplosionItemDTO
        End If

        'calculate quantity
        Dim lCalculationStrategy = aAlternativeCalculationStrategy
        If lCalculationStrategy Is Nothing Then
            'if no result from explosion. No quantities to calculate.
            If lFinalBomTree Is Nothing Then
                Return New BillOfMaterialExplosionItemDTO
            Else
                'if start quantity is not set use default calculation strategy from F.3 start point
                lCalculationStrategy = New PreorderQuantityCalculationStrategy(Session, "F.3")
            End If
        End If

        'calculate quantities
        If Not lCalculationStrategy Is Nothing Then
            ' The caller's quantity is used only when both BaseQuantity and Unit are given;
            ' otherwise the root's own quantity and unit are the starting point.
            Dim lBaseQuantity = New QuantityDTO
            'set main unit and quantity
            If Not aBillOfMaterialKey.BaseQuantity Is Nothing AndAlso Not String.IsNullOrEmpty(aBillOfMaterialKey.Unit) Then
                'If base quantity is set by the user use generated by the user value
                lBaseQuantity.Value = aBillOfMaterialKey.BaseQuantity
                lBaseQuantity.Unit = aBillOfMaterialKey.Unit
            Else
                lBaseQuantity.Value = lFinalBomTree.Quantity
                lBaseQuantity.Unit = lFinalBomTree.Unit
            End If

            ' The strategy works on the tree in place; its result is read from lFinalBomTree
            ' afterwards.
            lCalculationStrategy.CalculateQuantities(lFinalBomTree, lBaseQuantity)
        End If

        'translate units
        lFinalBomTree.Unit = lUnitPropertyHandler.GetTranslatedUnit(lFinalBomTree.Unit)
        ' The root's unit is translated separately on the line above, because TranslateUnit only
        ' walks Items.
        TranslateUnit(lFinalBomTree, lUnitPropertyHandler)

        Return lFinalBomTree
    End Function

#End Region

#Region "Translate Units"

    ''' <summary>
    ''' Depth-first recursion over child items; items with a null unit keep it but their children
    ''' are still visited.
    ''' </summary>
    Private Sub TranslateUnit(ByVal aProcessedBomTreeRoot As BillOfMaterialExplosionItemDTO, ByVal aUnitHandler As RnD.BusinessLayer.EF.Unit.UnitPropertyHandler)
        For Each lItem In aProcessedBomTreeRoot.Items
            Dim lUnit = lItem.Unit
            If Not lUnit Is Nothing Then
                lItem.Unit = aUnitHandler.GetTranslatedUnit(lItem.Unit)
            End If
            TranslateUnit(lItem, aUnitHandler)
        Next
    End Sub

#End Region

#Region "Process Bom Tree"

    ''' <summary>
    ''' Returns Nothing when there is no level 0 row. lBomExplosionResult is the current frontier:
    ''' it starts as the root and ProcessLevel swaps it for each new level's items. Level 0 is
    ''' removed from the passed dictionary.
    ''' </summary>
    Private Function ProcessBomTree(ByVal aLevelOrderedExplosionResult As Dictionary(Of Integer, List(Of Model.EF.RndprBomTree_Result))) As BillOfMaterialExplosionItemDTO
        Dim lFinalBomTree As BillOfMaterialExplosionItemDTO = Nothing
        Dim lBomExplosionResult = New List(Of BillOfMaterialExplosionItemDTO)
        'add entry level data first
        If aLevelOrderedExplosionResult.ContainsKey(0) Then
            ' Only the first level 0 row is used as root; any others are ignored.
            Dim lRoot = aLevelOrderedExplosionResult(0).First

            ' Single throws when no header, or more than one header, matches the root row's key.
            Dim lRootToInsert = Session.Context.RndvBomHeader.Single(Function(i) i.SP = lRoot.SP AndAlso i.SP_VERSION = lRoot.SP_VERSION.Value AndAlso i.LO = lRoot.LO AndAlso i.BOM_USAGE = lRoot.BOM_USAGE AndAlso i.ALTERNATIVE = lRoot.ALTERNATIVE)

            lFinalBomTree = BomExplosionAssembler.Map(lRootToInsert)
            ' The root's yield is fixed at 100, whatever the header mapping gave.
            lFinalBomTree.Yield = 100D
            'get material and fr of root node
            Dim lMaterial = Session.Context.RndvSp.FirstOrDefault(Function(x) x.SP = lFinalBomTree.ComponentSp AndAlso x.SP_VERSION = lFinalBomTree.ComponentSpVersion.Value)
            lFinalBomTree.ComponentMaterialValue = lMaterial.SP_VALUE
            lFinalBomTree.ComponentDescription = lMaterial.DESCRIPTION
            lFinalBomTree.ComponentUniqueId = lMaterial.UNIQUE_ID
            lFinalBomTree.ComponentSpSType = lMaterial.STYPE
            Dim lSpFr = Session.Context.RndvFr.Where(Function(x) x.FR = lMaterial.FR AndAlso x.FR_VERSION = lMaterial.FR_VERSION).FirstOrDefault
            'set picture for the level
            If Not lSpFr Is Nothing Then
                lFinalBomTree.ImageLink = lSpFr.IMG_LINK
            End If
            lFinalBomTree.IsAccessible = lRoot.IsAccessible
            ' The short location text is set only when the location is found.
            Dim lLocation = Session.Context.RndvLo.FindFast(Session.Context, lRootToInsert.LO)
            If Not lLocation Is Nothing Then
                lFinalBomTree.ComponentLocationShortDescription = lLocation.SHORT_DESC
            End If

            lBomExplosionResult.Add(lFinalBomTree)
            ' Removed so the level loop below starts at the first child level and does not handle
            ' the root again.
            aLevelOrderedExplosionResult.Remove(0)
        End If

        'add subitems from levels starting from level 1
        For Each lLevel In aLevelOrderedExplosionResult.Keys.OrderBy(Function(i) i)
            ' Keys are sorted so each level is matched against the items of the level before it.
            ' Without a root, the frontier is empty and nothing gets attached.
            ProcessLevel(lBomExplosionResult, aLevelOrderedExplosionResult(lLevel))
        Next

        Return lFinalBomTree
    End Function

    ''' <summary>
    ''' Parents whose IsAccessible parses to 0 get no children. Because they never enter the new
    ''' frontier, their whole subtree is dropped. Integer.Parse throws on a non-numeric value.
    ''' </summary>
    Private Sub ProcessLevel(ByVal aPreviousLevelParents As List(Of BillOfMaterialExplosionItemDTO), ByVal aBomTreeCurrentLevelItems As List(Of Model.EF.RndprBomTree_Result))
        Dim lFinalLevelResult = New List(Of BillOfMaterialExplosionItemDTO)
        For Each lBomItemParent In aPreviousLevelParents
            'get path before the current item in the bom tree
            Dim lPathToCurrentPosition = GetItemPathInBomTree(lBomItemParent)
            'if current item is accessible expand it
            If (Integer.Parse(lBomItemParent.IsAccessible) <> 0) Then
                'get subitems
                Dim lBomItems = GetBoMSubItemsFromParent(lBomItemParent, aBomTreeCurrentLevelItems, lPathToCurrentPosition)
                'add result to bom parent
                lBomItemParent.Items.AddRange(lBomItems)
                'add result to current level final result
                lFinalLevelResult.AddRange(lBomItems)
            End If
        Next

        'update bom item parents, they must contain subitems
        aPreviousLevelParents.Clear()
        ' The frontier now holds only this level's items, so the next level looks for parents
        ' among them.
        aPreviousLevelParents.AddRange(lFinalLevelResult)
    End Sub

    ''' <summary>
    ''' Builds the key a child row's Path must equal. For an item with Path "|R;1;L0;1;5" and SP
    ''' "A", version 2, location "L1", alternative 1, usage 5, the result is
    ''' "|R;1;L0;1;5|A;2;L1;1;5". Null values become empty text between the separators.
    ''' </summary>
    Private Function GetItemPathInBomTree(ByVal aBomItem As BillOfMaterialExplosionItemDTO) As String
        Dim lPathToCurrentPosition As String
        lPathToCurrentPosition = String.Format("|{0};{1};{2};{3};{4}", aBomItem.ComponentSp, aBomItem.ComponentSpVersion, aBomItem.ComponentLocation, aBomItem.ComponentAlternative, aBomItem.BomUsage)

        If Not String.IsNullOrEmpty(aBomItem.Path) Then
            lPathToCurrentPosition = aBomItem.Path & lPathToCurrentPosition
        End If

        Return lPathToCurrentPosition
    End Function

    Private Function GetBoMSubItemsFromParent(ByVal aBomItemParent As BillOfMaterialExplosionItemDTO, ByVal aBomTreeCurrentLevelItems As List(Of Model.EF.RndprBomTree_Result), ByVal aPathToCurrentPosition As String) As List(Of BillOfMaterialExplosionItemDTO)
        'map subitems
        Dim lResult = New List(Of BillOfMaterialExplosionItemDTO)
        ' Matching on the full path as well as the parent key keeps a component that appears in
        ' two branches from taking children meant for the other branch. Value is read from Parent,
        ' ParentRevision, ParentPlant and the parent's ComponentSpVersion, so each must be set.
        For Each lItem In aBomTreeCurrentLevelItems.Where(Function(x) x.Parent.Value = aBomItemParent.ComponentSp AndAlso x.ParentRevision.Value = aBomItemParent.ComponentSpVersion.Value AndAlso x.ParentPlant.Value = aBomItemParent.ComponentLocation AndAlso x.Path = aPathToCurrentPosition)
            'get bom item based on bom explosion sub item
            Dim lBomItemToInsert = Session.Context.RndvBomItem.Single(Function(i) i.SP = lItem.Parent.Value AndAlso i.SP_VERSION = lItem.ParentRevision.Value AndAlso i.LO = lItem.ParentPlant.Value AndAlso i.BOM_USAGE = lItem.BOM_USAGE AndAlso i.ALTERNATIVE = lItem.ALTERNATIVE AndAlso i.ITEM_NUMBER = lItem.ITEM_NUMBER)

            'create bom item subitem
            Dim lBomItem = BomExplosionAssembler.Map(lBomItemToInsert)
            ' The exploded row's alternative, version, flags, level and path replace what the
            ' mapped BOM item carries. The path is later used to find this item's own children.
            lBomItem.ComponentAlternative = lItem.COMPONENT_ALTERNATIVE
            lBomItem.ComponentSpVersion = lItem.SP_VERSION
            lBomItem.IsRecursive = lItem.IsRecursive
            lBomItem.IsAccessible = lItem.IsAccessible
            lBomItem.BomLevel = lItem.BomLevel
            lBomItem.Path = lItem.Path
            'set component specific information
            If Not lBomItem.ComponentSpVersion Is Nothing Then
                ' With a version, description, unique id and SType come from that exact
                ' specification version. Without one, only a description is taken from the first
                ' context row's material.
                Dim lSp = Session.Context.RndvSp.FirstOrDefault(Function(x) x.SP = lBomItemToInsert.COMPONENT_SP AndAlso x.SP_VERSION = lBomItem.ComponentSpVersion.Value)
                If Not lSp Is Nothing Then
                    lBomItem.ComponentDescription = lSp.DESCRIPTION
                    lBomItem.ComponentUniqueId = lSp.UNIQUE_ID
                    lBomItem.ComponentSpSType = lSp.STYPE
                End If
            Else
                Dim lPartialSp = Session.Context.RndvSpContext.Where(Function(x) x.SP = lBomItemToInsert.COMPONENT_SP).FirstOrDefault
                lBomItem.ComponentDescription = If(lPartialSp Is Nothing, Nothing, lPartialSp.RndvMaterial.DESCRIPTION)
            End If

            ' Picks the image of the FR linked to the component's specification version, or
            ' Nothing when there is no link.
            lBomItem.ImageLink = (From lFr In Session.Context.RndvFr
                                  From lSp In Session.Context.RndvSp
                                  Where lSp.SP = lBomItem.ComponentSp AndAlso lSp.SP_VERSION = lBomItem.ComponentSpVersion AndAlso lSp.FR = lFr.FR AndAlso lSp.FR_VERSION = lFr.FR_VERSION
                                  Select lFr.IMG_LINK).FirstOrDefault
            ' As for the root, the location text is filled only when the location exists.
            Dim lLocation = Session.Context.RndvLo.FindFast(Session.Context, lBomItemToInsert.COMPONENT_LOCATION)
            If Not lLocation Is Nothing Then
                lBomItem.ComponentLocationShortDescription = lLocation.SHORT_DESC
            End If

            lResult.Add(lBomItem)
        Next

        Return lResult
    End Function

#End Region

#Region "Set Main Unit and Quantity"

    ''' <summary>
    ''' Example: header Unit "kg", ToUnit "g", three items in "g" gives counts kg=1, g=4, so lUnit
    ''' is "g". "g" differs from "kg", but both are mass, so the header BaseQuantity and "kg" are
    ''' used. Since only mass units are counted, the first branch is taken whenever the header unit
    ''' is a mass unit.
    ''' </summary>
    Protected Sub SetMainUnitAndQuantity(ByVal aParam As BillOfMaterialExplosionParametersDTO, ByVal aBomHeader As BillOfMaterialHeaderDTO)
        'set main unit and quantity
        BuildUnitsDictionaries(aBomHeader)
        ' Requires at least one mass unit on the header or its items; with an empty dictionary
        ' First throws.
        Dim lValue = GetMaxValueOfDictionary()
        Dim lUnit = GetUnitFromDictionary(lValue)

        Dim lBomUnit = aBomHeader.Unit
        Dim lToBomUnit = aBomHeader.ToUnit

        If lUnit = lBomUnit OrElse HaveSameUnitType(lUnit, lBomUnit) Then
            aParam.BaseQuantity = aBomHeader.BaseQuantity
            aParam.Unit = lBomUnit
        ElseIf lUnit = lToBomUnit OrElse HaveSameUnitType(lUnit, lToBomUnit) Then
            aParam.BaseQuantity = aBomHeader.ConversionQuantity
            aParam.Unit = lToBomUnit
        Else
            aParam.Unit = lUnit
            ' No link to either header unit: the most frequent mass unit is used with a fixed base
            ' quantity of 100.
            aParam.BaseQuantity = 100
        End If
    End Sub

    ''' <summary>
    ''' Returns False when either unit has no RndvUnit row, so unknown units never match.
    ''' </summary>
    Private Function HaveSameUnitType(ByVal aUnit1 As String, ByVal aUnit2 As String) As Boolean
        Dim lUnit1 = Session.Context.RndvUnit.FirstOrDefault(Function(x) x.UNIT_MAIN = aUnit1)
        Dim lUnit2 = Session.Context.RndvUnit.FirstOrDefault(Function(x) x.UNIT_MAIN = aUnit2)
        If Not lUnit1 Is Nothing AndAlso Not lUnit2 Is Nothing Then
            Return lUnit1.UNIT_TP = lUnit2.UNIT_TP
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Items are limited to the header's full key, including the ICNODE and IINODE node numbers.
    ''' Both UOM and TO_UNIT of each item are counted.
    ''' </summary>
    Private Sub BuildUnitsDictionaries(ByVal aBomHeader As BillOfMaterialHeaderDTO)
        InitDictionaries(aBomHeader)
        Dim lBomComponents = Session.Context.RndvBomItem.Where(Function(x) x.SP = aBomHeader.SP.Value AndAlso
                                          x.SP_VERSION = aBomHeader.SP_Version.Value AndAlso
                                          x.BOM_USAGE = aBomHeader.BomUsage.Value AndAlso
                                          x.LO = aBomHeader.Location.Value AndAlso
                                          x.ALTERNATIVE = aBomHeader.Alternative.Value AndAlso x.ICNODE = aBomHeader.InfoCardNodeNumber.Value AndAlso x.IINODE = aBomHeader.InfoFieldNodeNumber.Value).ToList
        For Each lItem In lBomComponents
            Dim lUnit = lItem.UOM
            Dim lToUnit = lItem.TO_UNIT
            If HasMassUnitType(lUnit) Then
                SetUnitDictionaryValue(lUnit)
            End If
            If HasMassUnitType(lToUnit) Then
                SetUnitDictionaryValue(lToUnit)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Null or empty unit codes are not counted.
    ''' </summary>
    Private Sub SetUnitDictionaryValue(ByVal aKey As String)
        If Not String.IsNullOrEmpty(aKey) Then
            If mUnitDic.ContainsKey(aKey) Then
                mUnitDic(aKey) += 1
            Else
                mUnitDic.Add(aKey, 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The header Unit seeds a count of 1. ToUnit goes through SetUnitDictionaryValue, so when both
    ''' are the same unit it counts 2.
    ''' </summary>
    Private Sub InitDictionaries(ByVal aBomHeader As BillOfMaterialHeaderDTO)
        'instantiate dictionary
        mUnitDic = New Dictionary(Of String, Integer)

        'set values for main and to unit
        Dim lUnit = aBomHeader.Unit
        Dim lToUnit = aBomHeader.ToUnit

        If Not lUnit Is Nothing AndAlso HasMassUnitType(lUnit) Then
            mUnitDic.Add(lUnit, 1)
        End If

        If Not lToUnit Is Nothing AndAlso HasMassUnitType(lToUnit) Then
            SetUnitDictionaryValue(lToUnit)
        End If
    End Sub

    ''' <summary>
    ''' Returns the highest count, starting from the first entry's value.
    ''' </summary>
    Private Function GetMaxValueOfDictionary() As Integer
        Dim lFirstValue = mUnitDic.First

        Dim lMaxValue As Integer = lFirstValue.Value

        For Each lItem In mUnitDic
            lMaxValue = If(lItem.Value > lMaxValue, lItem.Value, lMaxValue)
        Next
        Return lMaxValue
    End Function

    ''' <summary>
    ''' When several units share the highest count, the first in dictionary enumeration order wins;
    ''' the value from the line below is always overwritten.
    ''' </summary>
    Private Function GetUnitFromDictionary(ByVal aValue As Integer) As String
        Dim value = mUnitDic.First.Key
        Dim lUnitList = mUnitDic.Where(Function(x) x.Value = aValue).Select(Function(y) y.Key).ToList
        value = lUnitList.FirstOrDefault
        Return value
    End Function

    ''' <summary>
    ''' Each call runs one RndvUnit query, and a unit with no row counts as not mass.
    ''' </summary>
    Private Function HasMassUnitType(ByVal aUnit As String) As Boolean
        Dim lUnit = Session.Context.RndvUnit.FirstOrDefault(Function(x) x.UNIT_MAIN = aUnit)
        If Not lUnit Is Nothing Then
            Return lUnit.UNIT_TP = MASS_UNIT_TYPE
        Else
            Return False
        End If
    End Function

#End Region

End Class

End Namespace

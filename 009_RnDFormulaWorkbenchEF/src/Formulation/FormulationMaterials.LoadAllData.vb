' Fills formulation material trees with data driven by the formulation layout: parameters,
' attributes, components, prices and calculated parameters. LoadAllDataPartial works on a flat
' list of materials without recursing. LoadAllData works on a single root and its children, and
' runs quantity calculations before and after the loads. For parameters, the layout's columns give
' a map from parameter id to column types. Active parameter definitions and specification values
' are fetched once for that map. Each material then gets a fresh parameter list, filled from its
' specification when a target exists and from defaults otherwise, optionally carrying values from
' a matching sync material.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Enums.Formulation
Imports RnD.Common.Enums.FWB.Formulation
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.FWB
Imports RnD.BusinessLayer.EF.Common.Communication
Imports RnD.BusinessLayer.EF.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common.Logging
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.BusinessLayer.Interfaces.FWB.Common
Imports RnD.FormulaWorkbench.EF.Common
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model.ParameterFG
Imports RnD.Common.Extensions
Imports RnD.Model.EF
Imports LorriVio.Logging
Imports System.Data.Entity
Imports System.Globalization
Imports RnD.BusinessLayer.EF.Common.Units
Imports RnD.BusinessLayer.EF.Common.Costs
Imports RnD.BusinessLayer.Interfaces.FWB.Common.Model
Imports RnD.BusinessLayer.Interfaces.FWB.Common.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation.Enums
Imports RnD.Common.Enums.CostRollup

Namespace Formulation
Partial Public Class FormulationMaterials
    Inherits FWBBusinessObject
    Implements IFormulationMaterials

#Region "Formatting"

    ''' <summary>
    ''' Each attribute keeps its raw value in OriginalValue before formatting. Numeric values under
    ''' a format that does not start with the Date or DateTime description are parsed as Decimal and
    ''' formatted as numbers. All other values, including the text "NaN", are passed to the
    ''' formatter as strings. With an empty format or a null value, only OriginalValue is set. The
    ''' returned list is new, but it holds the same attribute objects, now changed.
    ''' </summary>
    Private Function FormatAttributeValues(aAttributes As List(Of FormulationAttributeDTO)) As List(Of FormulationAttributeDTO)
        Dim lResult As List(Of FormulationAttributeDTO) = New List(Of FormulationAttributeDTO)()

        For Each lAttribute In aAttributes
            lAttribute.OriginalValue = lAttribute.Value

            If Not String.IsNullOrEmpty(lAttribute.Format) AndAlso lAttribute.Value IsNot Nothing Then
                If IsNumeric(lAttribute.Value) AndAlso Not lAttribute.Value.Equals("NaN") AndAlso
                    Not lAttribute.Format.StartsWith(RnD.BusinessLayer.EF.Utilities.Format.DateTime.GetDescription()) AndAlso
                    Not lAttribute.Format.StartsWith(RnD.BusinessLayer.EF.Utilities.Format.[Date].GetDescription()) Then
                    ' Invariant culture makes a dot be read as the decimal separator whatever the
                    ' current culture is, e.g. "1.5" becomes 1.5.
                    Dim lValue As Decimal = Convert.ToDecimal(lAttribute.Value, CultureInfo.InvariantCulture)
                    lAttribute.Value = ValueFormatter.FormatResult(lValue, "", lAttribute.Format).StringValue
                Else
                    lAttribute.Value = ValueFormatter.FormatResult(Nothing, lAttribute.Value, lAttribute.Format).StringValue
                End If
            End If

            lResult.Add(lAttribute)
        Next

        Return lResult
    End Function

#End Region

#Region "Gets"

    ''' <summary>
    ''' When no layout is passed, the first assigned layout of type Formulation for the request is
    ''' used. If there is none, the layout stays Nothing and no parameters are loaded. Unlike
    ''' LoadAllData, this path loads no images or specification statuses, runs no quantity
    ''' calculation, and handles only the listed materials, not their children.
    ''' </summary>
    Public Sub LoadAllDataPartial(aRequestId As Decimal, aMaterials As List(Of FormulationMaterialDTO), aFormulationBomHeader As FormulationBomHeaderDTO, Optional aCurrentLayout As FormulationLayoutDTO = Nothing) Implements IFormulationMaterials.LoadAllDataPartial
        Dim lCurrentLayout As FormulationLayoutDTO = aCurrentLayout

        If lCurrentLayout Is Nothing Then
            lCurrentLayout = Layouts.GetAssignedFormulationLayouts(aRequestId).FirstOrDefault(Function(aLayout) aLayout.LayoutType = LayoutType.Formulation)
        End If

        Dim lComparer = New SpecValuesComparer()
        ' Specification/version pairs are deduplicated with SpecValuesComparer, so each pair is
        ' queried once for the whole list.
        Dim lSpecList = (From lMaterial As FormulationMaterialDTO In aMaterials Select New SpecValues() With {.Specification = lMaterial.Specification, .SpecificationVersion = lMaterial.SpecificationVersion}).Distinct(lComparer).ToList()
        ' One timestamp is taken and passed to LoadPrices, so every material is priced at the same
        ' moment.
        Dim lNowForCalculation = Now()

        LoadParameters(aMaterials, lCurrentLayout, lSpecList)
        LoadAttributes(aMaterials, lCurrentLayout, lSpecList)
        LoadComponents(aMaterials)

        LoadPrices(aMaterials, lCurrentLayout, aFormulationBomHeader, lNowForCalculation)
        ' Calculated parameters are loaded last, after the parameters, attributes and prices
        ' above.
        LoadCalculatedParameters(aMaterials, lCurrentLayout)
    End Sub

    ''' <summary>
    ''' The sync material is passed to the parameter, attribute and price loads so they can reuse
    ''' values from an earlier copy of the same tree. The explosion item is passed only to the
    ''' attribute load.
    ''' </summary>
    Private Sub LoadAllData(aResultMat As FormulationMaterialDTO, aCurrentLayout As FormulationLayoutDTO, aFormulationBomHeader As FormulationBomHeaderDTO, Optional aExplosionItem As BillOfMaterialExplosionItemDTO = Nothing, Optional aSyncMaterial As FormulationMaterialDTO = Nothing)
        Dim lCurrentLayout As FormulationLayoutDTO = aCurrentLayout

        If lCurrentLayout Is Nothing Then
            lCurrentLayout = Layouts.GetAssignedFormulationLayouts(aResultMat.Request).FirstOrDefault(Function(aLayout) aLayout.LayoutType = LayoutType.Formulation)
        End If

        Dim lSpecList = New List(Of SpecValues)()
        ' Specs are collected from the whole tree. Deduplication here is by Specification alone,
        ' so only the first version met for a specification is kept.
        GetAllFormulationSpecs(aResultMat, lSpecList)

        ' Calculate quantities
        aResultMat.SetQuantityCalculator(QuantityCalculator)
        ' The calculator is attached to the root before quantities are computed, ahead of every
        ' load below.
        QuantityCalculator.CalculateAllMaterialQuantities(aResultMat)

        LoadImages(aResultMat)
        LoadParameters(aResultMat, lCurrentLayout, lSpecList, aSyncMaterial)
        LoadAttributes(aResultMat, lCurrentLayout, lSpecList, aExplosionItem, aSyncMaterial)
        LoadComponents(aResultMat)
        LoadSpecificationStatuses(aResultMat)
        LoadPrices(aResultMat, lCurrentLayout, aFormulationBomHeader, aSyncMaterial)
        LoadCalculatedParameters(aResultMat, lCurrentLayout)

        ' Calculate param quantities
        QuantityCalculator.CalculateParameterQuantities(aResultMat)
        QuantityCalculator.BuildRolledupFormulationComponentList(aResultMat)
    End Sub

    ''' <summary>
    ''' Walks the tree depth first, giving each child its parent's level plus one and linking it
    ''' back to the parent. For example, a root at level 0 gives levels 1 and 2 to its children and
    ''' grandchildren. A null material or null Children list ends that branch.
    ''' </summary>
    Private Sub UpdateChildLevels(aMaterial As FormulationMaterialDTO)
        If aMaterial Is Nothing OrElse aMaterial.Children Is Nothing Then
            Return
        End If

        For Each lChild In aMaterial.Children
            lChild.Level = aMaterial.Level + 1
            lChild.ParentUniqueId = aMaterial.MaterialUniqueID
            lChild.Parent = aMaterial
            UpdateChildLevels(lChild)
        Next
    End Sub

    ''' <summary>
    ''' Visits the tree parent before child and adds a specification only if no entry with the same
    ''' Specification is already in the list. Children must not be Nothing, because For Each over
    ''' Nothing throws.
    ''' </summary>
    Private Sub GetAllFormulationSpecs(aMat As FormulationMaterialDTO, ByRef aList As List(Of SpecValues))
        If Not aList.Any(Function(aSp) aSp.Specification = aMat.Specification) Then
            aList.Add(New SpecValues() With {.Specification = aMat.Specification, .SpecificationVersion = aMat.SpecificationVersion})
        End If

        For Each lChild In aMat.Children
            GetAllFormulationSpecs(lChild, aList)
        Next
    End Sub

    ''' <summary>
    ''' Sets the image link on every material in the tree, parent before children; as elsewhere,
    ''' Children must not be Nothing.
    ''' </summary>
    Private Sub LoadImages(aMat As FormulationMaterialDTO)
        aMat.ImageLink = GetFormulationMaterialImageLink(aMat)

        For Each lChild In aMat.Children
            LoadImages(lChild)
        Next
    End Sub

    ' Get all params by dataset level required to be loaded & calculated, level by level
    Private Function GetParametersToLoad(aFormulationLayout As FormulationLayoutDTO) As Dictionary(Of Decimal, List(Of String))
        ' Keys are parameter ids and values are the distinct column types asked for that id, in
        ' order of first appearance. A Nothing layout or detail list gives an empty map.
        Dim lResult = New Dictionary(Of Decimal, List(Of String))

        If aFormulationLayout IsNot Nothing AndAlso aFormulationLayout.FormulationGridLayoutDetails IsNot Nothing Then
            For Each lDetail In aFormulationLayout.FormulationGridLayoutDetails
                ' Only columns whose type contains the FormulationInitialParameter or
                ' InputContentParameter description are used.
                If lDetail.ColumnType.Contains(LayoutColumnType.FormulationInitialParameter.GetDescription()) OrElse
                    lDetail.ColumnType.Contains(LayoutColumnType.InputContentParameter.GetDescription()) Then
                    ' The parameter id is the text after the first "@" in ColumnID, e.g. "X@1234"
                    ' gives 1234. Without an "@", IndexOf returns -1, so the whole ColumnID is
                    ' parsed.
                    Dim lPRID As Decimal = Convert.ToDecimal(lDetail.ColumnID.Substring((lDetail.ColumnID.IndexOf("@")) + 1), CultureInfo.InvariantCulture)
                    ' The column type is the text after the first "___", e.g. "Param___Target"
                    ' gives "Target".
                    Dim lColType As String = lDetail.ColumnType.Substring(lDetail.ColumnType.IndexOf("___") + 3)

                    If Not lResult.ContainsKey(lPRID) Then
                        lResult.Add(lPRID,
                                    New List(Of String) From
                                        {
                                            lColType
                                        })
                    Else
                        Dim lColtypes As List(Of String) = lResult.Item(lPRID)

                        If Not lColtypes.Contains(lColType) Then
                            lColtypes.Add(lColType)
                        End If
                    End If
                End If
            Next
        End If

        Return lResult
    End Function

    ''' <summary>
    ''' Only active parameter rows are returned, keyed by ID, with the first row per ID kept. An id
    ''' that is inactive or unknown gets no entry.
    ''' </summary>
    Private Function GetParametersDefinitions(aParametersIds As List(Of Decimal)) As Dictionary(Of Decimal, ParameterDefinitionFullDTO)
        Dim lResult As Dictionary(Of Decimal, ParameterDefinitionFullDTO) = New Dictionary(Of Decimal, ParameterDefinitionFullDTO)
        Dim lParameters = (From lPr In Session.Context.RndvPr Where aParametersIds.Contains(lPr.PR) AndAlso lPr.ACTIVE = NullableBool.True).[Select](CustomMapper.RndvPr_Dto).ToList

        For Each lParam In lParameters
            If Not lResult.ContainsKey(lParam.ID.Value) Then
                lResult.Add(lParam.ID.Value, lParam)
            End If
        Next

        Return lResult
    End Function

    ''' <summary>
    ''' The specification query and the definitions are built once and shared by all materials in
    ''' the list. Parameters are built for each listed material only, not for its children.
    ''' </summary>
    Private Sub LoadParameters(aMaterials As List(Of FormulationMaterialDTO), aFormulationLayout As FormulationLayoutDTO, aSpecList As List(Of SpecValues))
        Dim lParamsToLoad As Dictionary(Of Decimal, List(Of String)) = GetParametersToLoad(aFormulationLayout)

        If lParamsToLoad.Any Then
            Dim lParamsIDs As List(Of Decimal) = lParamsToLoad.Keys.ToList()
            Dim lParamsFromSpecs As IQueryable(Of ParameterPPSGSpecificationDTO) = Specification.GetParameterValuesFromSpec(aSpecList, lParamsIDs)
            Dim lParamsDefinitions As Dictionary(Of Decimal, ParameterDefinitionFullDTO) = GetParametersDefinitions(lParamsIDs)

            For Each lMat In aMaterials
                Me.BuildParameters(lMat, lParamsToLoad, lParamsDefinitions, lParamsFromSpecs, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same lookups as the list overload, but applied to one root and all its descendants, with the
    ''' sync material passed down the tree.
    ''' </summary>
    Private Sub LoadParameters(aResultMat As FormulationMaterialDTO, aFormulationLayout As FormulationLayoutDTO, aSpecList As List(Of SpecValues), Optional aSyncMaterial As FormulationMaterialDTO = Nothing)
        Dim lParamsToLoad As Dictionary(Of Decimal, List(Of String)) = GetParametersToLoad(aFormulationLayout)

        If lParamsToLoad.Any Then
            Dim lParamsIDs As List(Of Decimal) = lParamsToLoad.Keys.ToList()
            Dim lParamsFromSpecs As IQueryable(Of ParameterPPSGSpecificationDTO) = Specification.GetParameterValuesFromSpec(aSpecList, lParamsIDs)
            Dim lParamsDefinitions As Dictionary(Of Decimal, ParameterDefinitionFullDTO) = GetParametersDefinitions(lParamsIDs)

            Me.BuildParameters(aResultMat, lParamsToLoad, lParamsDefinitions, lParamsFromSpecs, True, aSyncMaterial)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the material's parameter list with one new parameter for each (parameter id, column
    ''' type) pair. For example, {1234: [A, B]} yields two parameters for 1234.
    ''' </summary>
    Private Sub BuildParameters(aMaterial As FormulationMaterialDTO, aParameterList As Dictionary(Of Decimal, List(Of String)), aParameterDefinitionList As Dictionary(Of Decimal, ParameterDefinitionFullDTO), aParamsFromSpecs As IQueryable(Of ParameterPPSGSpecificationDTO), Optional aDoRecursive As Boolean = True, Optional aSyncMaterial As FormulationMaterialDTO = Nothing)
        aMaterial.Parameters = New List(Of FormulationParameterDTO)()

        'Init all Params OnDemand at Initial load
        For Each lParameter In aParameterList
            Dim lParamID As Decimal = lParameter.Key

            For Each lColumn In lParameter.Value
                ' The lookup depends only on the material and the parameter id, so every column of
                ' one parameter gets the same specification row.
                Dim lParamFromSpec As ParameterPPSGSpecificationDTO = ReturnParameterBasedOnSpec(aMaterial, lParamID, aParamsFromSpecs)
                Dim lNewFGParameter As FormulationParameterDTO = New FormulationParameterDTO(aMaterial, QuantityCalculator)
                Dim lOldParamFG As FormulationParameterDTO = Nothing

                If aSyncMaterial IsNot Nothing Then
                    ' The earlier parameter is found by id and column type and is used only on the
                    ' default path.
                    lOldParamFG = FindParameter(aSyncMaterial.Parameters, lParamID, lColumn)
                End If

                ' A specification row with an empty StringTarget counts as absent, so defaults are
                ' used. The default path reads the definition with Item, which throws
                ' KeyNotFoundException if GetParametersDefinitions returned no entry for the id.
                If lParamFromSpec IsNot Nothing AndAlso Not String.IsNullOrEmpty(lParamFromSpec.StringTarget) Then
                    ' Init param FG with spec param values
                    InitParameter(aMaterial, lParamFromSpec, lColumn, lNewFGParameter)
                Else
                    ' Init param FG with default param values
                    InitParameterToDefault(aMaterial, aParameterDefinitionList.Item(lParamID), lColumn, lNewFGParameter, lOldParamFG)
                End If

                aMaterial.Parameters.Add(lNewFGParameter)
            Next
        Next

        'Build Children Parameters
        If aDoRecursive Then
            For Each lChild In aMaterial.Children
                ' The sync child is matched by its unique id, and the first match is taken. A child
                ' with no match gets defaults without earlier values.
                Dim lMaterial As FormulationMaterialDTO = If(aSyncMaterial IsNot Nothing, aSyncMaterial.Children.FirstOrDefault(Function(aChildSync) aChildSync.MaterialUniqueID = lChild.MaterialUniqueID), Nothing)
                Me.BuildParameters(lChild, aParameterList, aParameterDefinitionList, aParamsFromSpecs, aDoRecursive, lMaterial)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Scans the specification values linearly and returns the first row matching the material's
    ''' specification, its version and the parameter id, or Nothing when none matches.
    ''' </summary>
    Private Function ReturnParameterBasedOnSpec(aMat As FormulationMaterialDTO, aParamID As Decimal, aParamsFromSpecs As IQueryable(Of ParameterPPSGSpecificationDTO)) As ParameterPPSGSpecificationDTO
        For Each lParam In aParamsFromSpecs
            If lParam.SP = aMat.Specification AndAlso lParam.SP_VERSION = aMat.SpecificationVersion AndAlso lParam.ParameterDefinition = aParamID Then
                Return lParam
            End If
        Next

        Return Nothing
    End Function

#End Region

End Class
End Namespace

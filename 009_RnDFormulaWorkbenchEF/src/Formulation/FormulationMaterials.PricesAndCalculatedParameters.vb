' Private helpers of FormulationMaterials that read a formulation grid layout to decide which
' prices, calculated parameters and attributes to load, and then fill material DTOs with them.
' Layout columns carry their parameters after an "@" in ColumnType or ColumnID. GetPricesToLoad
' and GetCalculatedParametersToLoad parse these into deduplicated collections. The LoadPrices and
' LoadCalculatedParameters overloads hand those collections to MaterialPrices.BuildPrices or
' BuildCalculatedParameters. InitParameter and InitParameterToDefault fill a parameter DTO either
' from a specification row or from a parameter definition.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Helper
Imports RnD.Common.Logger
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Model.EF

Namespace Formulation

    Partial Public Class FormulationMaterials
        Inherits FWBBusinessObject
        Implements IFormulationMaterials

#Region "Private Helper Methods"

        ''' <summary>
        ''' Copies identity, info-card and display fields from the specification row, and reads the
        ''' quantity from the property of that row whose name equals aHeader.
        ''' </summary>
        Private Sub InitParameter(aMat As FormulationMaterialDTO, aParamFromSpec As ParameterPPSGSpecificationDTO, aHeader As String, ByRef aNewParameter As FormulationParameterDTO)
            With aNewParameter
                .Request = aMat.Request
                .ParameterID = aParamFromSpec.ParameterDefinition.Value
                .ParameterVersion = aParamFromSpec.ParameterDefinitionVersion.Value
                .Header = aHeader
                .ParameterSequence = aParamFromSpec.Sequence
                .InfoCard = aParamFromSpec.InfoCard
                .InfoCardNode = aParamFromSpec.InfoCardNode
                .InfoFieldNode = aParamFromSpec.InfoFieldNode
                .MaterialUniqueID = aMat.MaterialUniqueID
                .ShortDescription = aParamFromSpec.ShortDescription

                ' aHeader must name a public property of the specification DTO, otherwise
                ' GetProperty returns Nothing and GetValue throws; when the property value is
                ' Nothing, Quantity keeps whatever it already held.
                If aParamFromSpec.GetType().GetProperty(aHeader).GetValue(aParamFromSpec, Nothing) IsNot Nothing Then
                    ' The value goes to an invariant string, is parsed as Decimal and then
                    ' converted to Double, e.g. 12.5 becomes "12.5", then 12.5D, then 12.5; a
                    ' non-numeric string throws FormatException.
                    .Quantity = Convert.ToDouble(Decimal.Parse(Convert.ToString(aParamFromSpec.GetType().GetProperty(aHeader).GetValue(aParamFromSpec, Nothing), Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture))
                End If

                .Unit = aParamFromSpec.Unit
                .Format = aParamFromSpec.Format

            End With
        End Sub

        ''' <summary>
        ''' Used when no specification value exists: info-card nodes are zeroed and Quantity comes
        ''' from aSyncParameter, or gets Nothing when no sync parameter is passed.
        ''' </summary>
        Private Sub InitParameterToDefault(aMat As FormulationMaterialDTO, aParamDefinition As ParameterDefinitionFullDTO, aHeader As String, ByRef aNewParameter As FormulationParameterDTO, aSyncParameter As FormulationParameterDTO)
            With aNewParameter
                .Request = aMat.Request
                .ParameterID = aParamDefinition.ID.Value
                .ParameterVersion = aParamDefinition.ObjectVersion.Value
                .Header = aHeader
                .ParameterSequence = aParamDefinition.Sequence
                .InfoCard = 0
                .InfoCardNode = 0
                .InfoFieldNode = 0
                .MaterialUniqueID = aMat.MaterialUniqueID
                .ShortDescription = aParamDefinition.ShortDescription
                .Quantity = aSyncParameter?.Quantity
                .Unit = aParamDefinition.Unit
                .Format = aParamDefinition.Format
            End With
        End Sub

        ''' <summary>
        ''' Walks the tree depth-first, setting a parent's status before its children's; Children
        ''' must not be Nothing at any level.
        ''' </summary>
        Private Sub LoadSpecificationStatuses(aMaterial As FormulationMaterialDTO)
            SetSpecificationStatus(aMaterial)
            For Each lChildMaterial In aMaterial.Children
                LoadSpecificationStatuses(lChildMaterial)
            Next
        End Sub

        ''' <summary>
        ''' Returns (price type, location, isDynamic) tuples parsed from price columns whose
        ''' ColumnType text after the first "@" is split by mSplitElement, e.g. parts "5","10" give
        ''' (5, 10, False), and parts "5","10","1" give a dynamic price whose location is replaced
        ''' by the BOM header's location.
        ''' </summary>
        Private Function GetPricesToLoad(aFormulationLayout As FormulationLayoutDTO, aBomHeader As FormulationBomHeaderDTO) As List(Of Tuple(Of Decimal, Decimal, Boolean))
            Dim lPricesToLoad = New List(Of Tuple(Of Decimal, Decimal, Boolean))

            If aFormulationLayout IsNot Nothing AndAlso aFormulationLayout.FormulationGridLayoutDetails IsNot Nothing Then
                For Each lDetail In aFormulationLayout.FormulationGridLayoutDetails

                    ' Contains rather than StartsWith, so the description followed by "@" may
                    ' appear anywhere in the column type.
                    If lDetail.ColumnType.Contains($"{LayoutColumnType.FormulationPrice.GetDescription}@") OrElse lDetail.ColumnType.Contains($"{LayoutColumnType.PriceUnit.GetDescription}@") Then
                        ' At least two parts are required after the "@", otherwise indexing part 1
                        ' throws; each part must parse as an invariant decimal.
                        Dim lPriceParams = (From lValues In lDetail.ColumnType.Substring(lDetail.ColumnType.IndexOf("@") + 1).Split(mSplitElement, StringSplitOptions.None)
                                            Select CType(lValues, Object)).ToArray()
                        Dim lPriceType = Convert.ToDecimal(lPriceParams(0), Globalization.CultureInfo.InvariantCulture)
                        Dim lLocation = Convert.ToDecimal(lPriceParams(1), Globalization.CultureInfo.InvariantCulture)
                        Dim lIsDynamicPrice = lPriceParams.Count = 3 AndAlso Convert.ToDecimal(lPriceParams(2), Globalization.CultureInfo.InvariantCulture) = 1
                        If lIsDynamicPrice Then
                            If aBomHeader Is Nothing Then Throw New Exception("The layout contains dynamic prices but no Location information was provided via the FormulationBomHeader")
                            lLocation = aBomHeader.Location
                        End If
                        ' Deduplication looks at type and location only, so when a static column
                        ' 5@10 comes first and a dynamic column resolves to location 10, only the
                        ' first tuple (not dynamic) is kept.
                        If Not lPricesToLoad.Any(Function(aPrice As Tuple(Of Decimal, Decimal, Boolean)) aPrice.Item1 = lPriceType AndAlso aPrice.Item2 = lLocation) Then
                            lPricesToLoad.Add(Tuple.Create(lPriceType, lLocation, lIsDynamicPrice))
                        End If
                    End If
                Next
            End If

            Return lPricesToLoad
        End Function

        ''' <summary>
        ''' List overload: unlike the single-material overload it does not check the layout type,
        ''' uses the caller's effective date, and calls BuildPrices only when at least one price
        ''' column exists.
        ''' </summary>
        Private Sub LoadPrices(aMaterials As List(Of FormulationMaterialDTO), aLayout As FormulationLayoutDTO, aBomHeader As FormulationBomHeaderDTO, aEffectiveDate As DateTimeOffset)
            If aLayout Is Nothing Then Return

            Dim lPricesToLoad = GetPricesToLoad(aLayout, aBomHeader)

            If lPricesToLoad.Any Then
                MaterialPrices.BuildPrices(aMaterials, aEffectiveDate, lPricesToLoad)
            End If
        End Sub

        ''' <summary>
        ''' Single-material overload, only for MaterialList layouts: prices are built first, and
        ''' then quantities are calculated per price on the material's quantity calculator, so the
        ''' two steps must stay in this order.
        ''' </summary>
        Private Sub LoadPrices(aResultMat As FormulationMaterialDTO, aLayout As FormulationLayoutDTO, aBomHeader As FormulationBomHeaderDTO, Optional aSyncMaterial As FormulationMaterialDTO = Nothing)
            If aLayout Is Nothing OrElse aLayout.LayoutType <> RnD.Common.Enums.LayoutType.MaterialList Then Return

            Dim lPricesToLoad = GetPricesToLoad(aLayout, aBomHeader)
            If lPricesToLoad.Any Then
                Dim lDefaultEffectiveDate = DateTimeOffset.Now
                ' Converting the midnight DateTime to DateTimeOffset applies the local time-zone
                ' offset, so the default is today at local midnight.
                Dim lDefaultEffectiveDateValue = CType(lDefaultEffectiveDate.Date, DateTimeOffset)

                ' SingleOrDefault throws if more than one row matches the specification and
                ' version; when none matches, today stays the effective date.
                Dim lSpVersion = Session.Context.RndvSp.SingleOrDefault(Function(aSp) aSp.SP = aResultMat.Specification AndAlso aSp.SP_VERSION = aResultMat.SpecificationVersion)
                ' For an inactive specification version, prices are taken as of its EFFECTIVE_FROM
                ' date, which must then be set because .Value is read.
                If lSpVersion IsNot Nothing AndAlso lSpVersion.ACTIVE <> RnD.Common.Enums.NullableBool.Yes Then
                    lDefaultEffectiveDateValue = CType(lSpVersion.EFFECTIVE_FROM.Value.Date, DateTimeOffset)
                End If

                MaterialPrices.BuildPrices(aResultMat, lDefaultEffectiveDateValue, lPricesToLoad, aSyncMaterial)

                For Each lPrice In lPricesToLoad

                    Dim lPriceType = lPrice.Item1
                    Dim lLocation = lPrice.Item2
                    Dim lCalcResults = New List(Of FormulationPriceCalculationResultDTO)
                    ' DynamicPlant reads aBomHeader.Location only for dynamic prices;
                    ' GetPricesToLoad has already thrown if a dynamic price exists without a
                    ' header.
                    Dim lIdentifier = New FormulationPriceIdentifier() With {.PriceType = lPriceType, .PlantLO = lLocation, .IsDynamic = lPrice.Item3, .DynamicPlant = If(lPrice.Item3, aBomHeader.Location, 0)}
                    aResultMat.GetQuantityCalculator().CalculatePriceQuantities(lIdentifier, aResultMat, lCalcResults)

                Next
            End If


        End Sub

        ''' <summary>
        ''' Maps each calculated-parameter ID (the decimal after "@" in ColumnID) to the column's
        ''' DisplayTitle, used later as its short description; the first column for an ID wins.
        ''' </summary>
        Private Function GetCalculatedParametersToLoad(aLayout As FormulationLayoutDTO) As Dictionary(Of Decimal, String)
            Dim lCalculatedParametersToLoad As New Dictionary(Of Decimal, String)

            If aLayout IsNot Nothing AndAlso aLayout.FormulationGridLayoutDetails IsNot Nothing Then
                For Each lDetail In aLayout.FormulationGridLayoutDetails

                    If lDetail.ColumnType.Contains($"{LayoutColumnType.CalculatedParameterQuantity.GetDescription}@") OrElse lDetail.ColumnType.Contains($"{LayoutColumnType.CalculatedParameterRange.GetDescription}@") Then

                        ' If ColumnID has no "@", IndexOf returns -1 and the whole ID is parsed,
                        ' which must then itself be a decimal.
                        Dim lcolumnId = Convert.ToDecimal(lDetail.ColumnID.Substring(lDetail.ColumnID.IndexOf("@") + 1), Globalization.CultureInfo.InvariantCulture)
                        If (Not lCalculatedParametersToLoad.ContainsKey(lcolumnId)) Then
                            lCalculatedParametersToLoad.Add(lcolumnId, lDetail.DisplayTitle)
                        End If

                    End If

                Next
            End If

            Return lCalculatedParametersToLoad
        End Function

        ''' <summary>
        ''' List overload passes aDoRecursive False, so only the listed materials get calculated
        ''' parameters and their children are left unchanged.
        ''' </summary>
        Private Sub LoadCalculatedParameters(aMaterials As List(Of FormulationMaterialDTO), aLayout As FormulationLayoutDTO)
            If aLayout IsNot Nothing AndAlso aLayout.LayoutType = RnD.Common.Enums.LayoutType.MaterialList Then

                Dim lCalculatedParameters As Dictionary(Of Decimal, String) = GetCalculatedParametersToLoad(aLayout)

                For Each lMat In aMaterials
                    BuildCalculatedParameters(lMat, lCalculatedParameters, aLayout.DefaultCalculationFormulas, False)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Single-material overload recurses into all descendants through
        ''' BuildCalculatedParameters' default.
        ''' </summary>
        Private Sub LoadCalculatedParameters(aResultMat As FormulationMaterialDTO, aLayout As FormulationLayoutDTO)
            If aLayout IsNot Nothing AndAlso aLayout.LayoutType = RnD.Common.Enums.LayoutType.MaterialList Then

                Dim lCalculatedParameters As Dictionary(Of Decimal, String) = GetCalculatedParametersToLoad(aLayout)

                BuildCalculatedParameters(aResultMat, lCalculatedParameters, aLayout.DefaultCalculationFormulas)
            End If
        End Sub

        ''' <summary>
        ''' Replaces any existing CalculatedParameters with a fresh list, numbering the entries from
        ''' 0 in dictionary enumeration order; numbering restarts at 0 for each material.
        ''' </summary>
        Private Sub BuildCalculatedParameters(aMat As FormulationMaterialDTO, aCalculatedParameterList As Dictionary(Of Decimal, String), aDefaultCalcFormulas As IEnumerable(Of FormulationLayoutDetailFormulaDTO), Optional aDoRecursive As Boolean = True)
            Dim lCalculatedParameterSequence As Decimal = 0
            aMat.CalculatedParameters = New List(Of FormulationCalculatedParameterDTO)

            'clone the formula list
            Dim lCalculatedFormulas = If(aDefaultCalcFormulas IsNot Nothing, aDefaultCalcFormulas.ToList(), New List(Of FormulationLayoutDetailFormulaDTO)())

            For Each CalcParamID In aCalculatedParameterList.Keys

                ' Nothing when the layout has no default formula for this ID.
                Dim lCalculationFormula = ReturnCalculationFormulaBasedOnID(CalcParamID, lCalculatedFormulas)
                Dim lNewCalcParameter As New FormulationCalculatedParameterDTO
                InitCalculationParameter(aMat, CalcParamID, aCalculatedParameterList(CalcParamID), lCalculationFormula, lCalculatedParameterSequence, lNewCalcParameter)
                aMat.CalculatedParameters.Add(lNewCalcParameter)
                lCalculatedParameterSequence += 1
            Next

            ' Children receive the already-copied formula list rather than the caller's sequence.
            If aDoRecursive Then
                For Each lChildMaterial In aMat.Children
                    BuildCalculatedParameters(lChildMaterial, aCalculatedParameterList, lCalculatedFormulas, aDoRecursive)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Linear search returning the first formula whose ParameterID matches, or Nothing.
        ''' </summary>
        Private Function ReturnCalculationFormulaBasedOnID(aCalcParamID As Decimal, aDefaultCalcFormulas As IEnumerable(Of FormulationLayoutDetailFormulaDTO)) As String
            For Each formulaDTO As FormulationLayoutDetailFormulaDTO In aDefaultCalcFormulas
                If formulaDTO.ParameterID = aCalcParamID Then
                    Return formulaDTO.CalculationFormula
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' ParameterVersion is fixed at 1 for every calculated parameter built here.
        ''' </summary>
        Private Sub InitCalculationParameter(aMat As FormulationMaterialDTO, aCalcParamID As Decimal, aShortDescr As String, aFormula As String, aParamSequence As Decimal, ByRef aNewCalcParameter As FormulationCalculatedParameterDTO)
            With aNewCalcParameter
                .Request = aMat.Request
                .ParameterID = aCalcParamID
                .ParameterVersion = 1
                .ParameterSequence = aParamSequence
                .ShortDescription = aShortDescr
                .CalculationFormula = aFormula
                .MaterialUniqueID = aMat.MaterialUniqueID
            End With
        End Sub

        ''' <summary>
        ''' Sorts layout columns into material and BoM attribute ID lists by the decimal after "@"
        ''' in ColumnID; no duplicate check is made here.
        ''' </summary>
        Private Function GetAttributesToLoad(aFormulationLayout As FormulationLayoutDTO) As FormulationAttributesMeta
            Dim lAttributesToLoad = New FormulationAttributesMeta
            If aFormulationLayout IsNot Nothing AndAlso aFormulationLayout.FormulationGridLayoutDetails IsNot Nothing Then
                For Each lDetail In aFormulationLayout.FormulationGridLayoutDetails
                    ' Select Case True takes the first true case, so a column type containing both
                    ' descriptions is added to MaterialAttributes only; here the check does not
                    ' require the "@" suffix.
                    Select Case True
                        Case lDetail.ColumnType.Contains(LayoutColumnType.MaterialAttribute.GetDescription)
                            Dim lAttributeId = lDetail.ColumnID.Substring(lDetail.ColumnID.IndexOf("@") + 1)
                            lAttributesToLoad.MaterialAttributes.Add(Convert.ToDecimal(lAttributeId, Globalization.CultureInfo.InvariantCulture))

                        Case lDetail.ColumnType.Contains(LayoutColumnType.FormulationBoMAttribute.GetDescription)
                            Dim lAttributeId = lDetail.ColumnID.Substring(lDetail.ColumnID.IndexOf("@") + 1)
                            lAttributesToLoad.BoMAttributes.Add(Convert.ToDecimal(lAttributeId, Globalization.CultureInfo.InvariantCulture))
                    End Select
                Next
            End If
            Return lAttributesToLoad
        End Function

#End Region


    End Class

End Namespace

Option Strict Off

Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.CalculationStrategy
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Exceptions

Namespace Specification.BoMExplosionQuantityCalculation


    ''' <summary>
    ''' Sums nutrient parameters from profile grids of the exploded components, weighted by each
    ''' component's contribution, into one entry per parameter.
    ''' </summary>
    Public Class NutritionalCalculationStrategy
        Inherits BasePreorderQuantityCalculationStrategy

#Region "Fields"

        Private mConfiguration As INutritionalConfiguration
        Private mNutritionalParameters As List(Of NutritionalParameterDTO)

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Quantities default to the "F.3" format.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection), aConfiguration As INutritionalConfiguration, Optional aQuantityFormat As String = "F.3")
            MyBase.New(aSession, aQuantityFormat)
            If (aConfiguration Is Nothing) Then
                Throw New ArgumentNullException("aConfiguration")
            End If
            mConfiguration = aConfiguration
            mNutritionalParameters = New List(Of NutritionalParameterDTO)()
        End Sub
#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Returns the live list, which keeps accumulating across every item this instance
        ''' processes.
        ''' </summary>
        Public ReadOnly Property NutritionalParameters As List(Of NutritionalParameterDTO)
            Get
                Return mNutritionalParameters
            End Get
        End Property

#End Region

#Region "Public Methods"

        Protected Overrides Function ExecuteExplosionItemActions(aBomExplosionItem As BillOfMaterialExplosionItemDTO, aItemType As ExplosionItemType, aExplosionQuantity As RnD.BusinessLayer.Interfaces.Belmebex.Model.QuantityDTO, aContributionOfItem As Decimal?) As PreorderQuantityCalculationStrategy.ItemActionResult

            'step 1 : no specific action on SP
            If (ShouldConsiderPPSGs(aBomExplosionItem, aItemType)) Then

                'step 2 : we want to calculate the nutritional value only for a  specific PPSG (or for SP self)
                Dim nutritionalParamGridCfg = mConfiguration.GetNutritionalParameterProfileGrid(aBomExplosionItem.ComponentSp, aBomExplosionItem.ComponentSpVersion.Value)
                ' Items without a configured grid or info field add nothing, and the explosion
                ' carries on into their components.
                If (nutritionalParamGridCfg IsNot Nothing AndAlso nutritionalParamGridCfg.ParameterProfileGridInfoField IsNot Nothing) Then

                    ' Each row matching the specification version and the grid's info card and
                    ' node coordinates is one nutrient parameter.
                    Dim lParamSpecList As IQueryable(Of RndvSpIiPpsgRow) = Session.Context.RndvSpIiPpsgRow.Where(
                    Function(x) x.SP = aBomExplosionItem.ComponentSp _
                        AndAlso x.SP_VERSION = aBomExplosionItem.ComponentSpVersion.Value _
                        AndAlso x.IC = nutritionalParamGridCfg.ParameterProfileGridInfoField.InfoCard.Value _
                        AndAlso x.ICNODE = nutritionalParamGridCfg.ParameterProfileGridInfoField.InfoCardNodeNumber.Value _
                        AndAlso x.IINODE = nutritionalParamGridCfg.ParameterProfileGridInfoField.InfoFieldNodeNumber.Value)

                    'lParamSpecList contains the parameters to add
                    For Each lRow In lParamSpecList
                        AddNutritionalParameter(lRow, nutritionalParamGridCfg.ValueColumn, aContributionOfItem)
                    Next

                    ' Only reached once a grid was found for this item. Stopping here keeps the
                    ' components of a counted specification from being counted again.
                    If (mConfiguration.PPSGLevel = PPSGLevel.IncludeFirstLevelOnly) Then
                        'In this case, we must stop the explosion after the first level (the added specifications will have no components to explode)
                        Return PreorderQuantityCalculationStrategy.ItemActionResult.StopExplosion
                    End If
                End If
            End If

            Return PreorderQuantityCalculationStrategy.ItemActionResult.ContinueExplosion
        End Function

        ''' <summary>
        ''' Add the nutritional parameter from the corresponding RndvSpIiPpsgRow
        ''' </summary>
        ''' <param name="aSpecToAdd">The specification to add</param>
        ''' <param name="aValueColumn">The column to use to take the required value</param>
        ''' <param name="aProportionToTake">The proportion of the parameter to take into account</param>
        Private Sub AddNutritionalParameter(aSpecToAdd As RndvSpIiPpsgRow, aValueColumn As NutritionalDataValueColumn, aProportionToTake As Decimal?)

            'Look if th parameter is already defined in the list
            Dim alreadyAdded As NutritionalParameterDTO = mNutritionalParameters.FirstOrDefault(Function(x) x.ParameterDefinition.Value = aSpecToAdd.PR)

            'Get the value depending on the value column to take
            Dim lNewValue As Double? = GetNutritionalColumnValue(aValueColumn, aSpecToAdd)

            'If a value must be added then we must take the right proportion
            If lNewValue.HasValue Then

                ' The proportion is a percentage, so a missing proportion counts as 0 and
                ' contributes nothing. For example, a share of 25 and a cell value of 12 add 25 *
                ' 12 / 100 = 3.
                lNewValue = Convert.ToDouble(If(aProportionToTake.HasValue, aProportionToTake.Value, 0)) * lNewValue.Value / 100
            End If

            ' A row without its own format falls back to "F.2". Only the first row's format is
            ' kept and used for later totals.
            Dim lFormat As String = If(String.IsNullOrEmpty(aSpecToAdd.FORMAT), "F.2", aSpecToAdd.FORMAT)
            Dim lNewStringValue As String = If(lNewValue.HasValue, ValueFormatter.FormatResult(CDec(lNewValue), "", lFormat).StringValue, Nothing)
            'If parameter is not already in set, add it to the list
            If (alreadyAdded Is Nothing) Then
                ' The first row seen for a parameter fixes its unit and format for the whole
                ' roll-up. Values from later rows are converted into that unit before they are
                ' summed.
                mNutritionalParameters.Add(New NutritionalParameterDTO() With {.ParameterDefinition = aSpecToAdd.PR,
                                                                                .ShortDescription = aSpecToAdd.SHORT_DESC,
                                                                                .Format = lFormat,
                                                                                .Value = lNewValue,
                                                                                .StringValue = lNewStringValue,
                                                                                .Unit = aSpecToAdd.UNIT
                                       })
            Else

                ' A row without a value leaves the running total untouched. A first row without a
                ' value stores Nothing, and later values are added to it as if it were 0.
                If (lNewValue.HasValue) Then

                    'Before adding the value we must convert it into the unit defined to aggregate
                    If (UnitConversionNeeded(aSpecToAdd, alreadyAdded)) Then
                        ' Units the converter cannot map raise a BusinessException instead of
                        ' mixing values in different units.
                        If (UnitConverter.CanConvert(aSpecToAdd.UNIT, alreadyAdded.Unit)) Then
                            lNewValue = UnitConverter.Convert(aSpecToAdd.UNIT, lNewValue.Value, alreadyAdded.Unit)
                        Else
                            Throw New BusinessException(GetConversionErrorMessage(aSpecToAdd, alreadyAdded))
                        End If
                    End If

                    'Add the new value to already memorized value
                    alreadyAdded.Value = If(alreadyAdded.Value.HasValue, alreadyAdded.Value, 0) + If(lNewValue.HasValue, lNewValue.Value, 0)

                    'Format the result
                    alreadyAdded.StringValue = ValueFormatter.FormatResult(Convert.ToDecimal(alreadyAdded.Value), "", alreadyAdded.Format).StringValue

                End If
            End If

        End Sub

        ''' <summary>
        ''' Raises a BusinessException when only one side has a unit. Returns True only when both
        ''' have units that differ as strings.
        ''' </summary>
        Private Function UnitConversionNeeded(aSpecToAdd As RndvSpIiPpsgRow, aAlreadyAdded As NutritionalParameterDTO) As Boolean

            'If both have no unit, then no conversion needed
            If (Not HasUnit(aSpecToAdd) AndAlso Not HasUnit(aAlreadyAdded)) Then
                Return False
            End If

            'If the spec to add has a unit but not the previous one -> exception
            'If the spec to add does not have a unit but the previous one has one -> exception
            If ((HasUnit(aSpecToAdd) AndAlso Not HasUnit(aAlreadyAdded)) OrElse (Not HasUnit(aSpecToAdd) AndAlso HasUnit(aAlreadyAdded))) Then
                Throw New BusinessException(GetConversionErrorMessage(aSpecToAdd, aAlreadyAdded))
            End If

            Return aSpecToAdd.UNIT <> aAlreadyAdded.Unit
        End Function

        Private Function GetConversionErrorMessage(aSpecToAdd As RndvSpIiPpsgRow, aAlreadyAdded As NutritionalParameterDTO) As String
            Dim lSpName As String = aSpecToAdd.SHORT_DESC
            Dim lSpUnit As String = If(HasUnit(aSpecToAdd), aSpecToAdd.UNIT, "undefined")
            Dim lTotalUnit As String = If(HasUnit(aAlreadyAdded), aAlreadyAdded.Unit, "undefined")
            Dim lSpecification As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aSpecToAdd.SP, aSpecToAdd.SP_VERSION)
            ' The message takes, in order, the parameter name, the row's unit, the total's unit,
            ' the specification value and the version as an integer.
            Return String.Format(GetTranslatedException("CannotConvertNutritionalUnit"), lSpName, lSpUnit, lTotalUnit, lSpecification.SP_VALUE, Convert.ToInt32(lSpecification.SP_VERSION))
        End Function
        Friend Function HasUnit(aParameterSpec As RndvSpIiPpsgRow) As Boolean
            Return Not String.IsNullOrEmpty(aParameterSpec.UNIT)
        End Function

        Friend Function HasUnit(aNutrParam As NutritionalParameterDTO) As Boolean
            Return Not String.IsNullOrEmpty(aNutrParam.Unit)
        End Function

        ''' <summary>
        ''' Get the value from the corresponding column of the row
        ''' </summary>
        ''' <param name="aColumn">The column</param>
        ''' <param name="aRow">The Row</param>
        Private Function GetNutritionalColumnValue(aColumn As NutritionalDataValueColumn, aRow As RndvSpIiPpsgRow) As Double?
            ' The cell is matched on the enum member's name. A missing cell yields Nothing, so the
            ' row adds no value.
            Dim lFoundCell As RndvSpIiPpsgCell = aRow.RndvSpIiPpsgCell.FirstOrDefault(Function(x) x.COL_TP = aColumn.ToString())
            If (lFoundCell IsNot Nothing) Then
                Return lFoundCell.VALUE
            End If

            Return Nothing
        End Function

        Protected Function ShouldConsiderPPSGs(aBomExplosionItem As BillOfMaterialExplosionItemDTO, aItemType As BaseQuantityCalculationStrategy.ExplosionItemType) As Boolean

            ' Under IncludeChildrenOfSelectedSpecificationOnly, only specification items marked
            ' relevant to the regulatory roll-up count. Under IncludeFirstLevelOnly, other item
            ' types also count unless they are the selected specification itself. Any other level
            ' counts nothing.
            If (mConfiguration.PPSGLevel = PPSGLevel.IncludeChildrenOfSelectedSpecificationOnly) Then
                If (aItemType = BaseQuantityCalculationStrategy.ExplosionItemType.Specification) Then
                    Return mConfiguration.IsRelevantToRegulatoryRollUp(aBomExplosionItem.ComponentSp, aBomExplosionItem.ComponentSpVersion.Value)
                Else
                    Return False
                End If
            ElseIf (mConfiguration.PPSGLevel = PPSGLevel.IncludeFirstLevelOnly) Then
                If (aItemType = BaseQuantityCalculationStrategy.ExplosionItemType.Specification) Then
                    Return mConfiguration.IsRelevantToRegulatoryRollUp(aBomExplosionItem.ComponentSp, aBomExplosionItem.ComponentSpVersion.Value)
                Else
                    Return mConfiguration.Specification <> aBomExplosionItem.ComponentSp
                End If
            Else
                Return False
            End If
        End Function

#End Region

    End Class
End Namespace

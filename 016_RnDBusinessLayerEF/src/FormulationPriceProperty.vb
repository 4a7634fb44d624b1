' Formulation material price references resolve in two steps across these two calculation cells.
' The plant-context cell is indexed by a plant number, or by the BOM header location in dynamic
' mode. It picks one price record of its price type and returns a value cell wrapping that record.
' The value cell exposes only Price and ContributedPrice, each as a numeric primitive cell. Both
' cells report the material DTO as their cell DTO, and every other operation throws, so callers
' must index first and then read a property.
Imports RnD.MultiValueVariables
Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Customizations.Interfaces


''' <summary>
''' Used to evaluate formulation material price on plant context, i.e. Material_XXX.Prices[YYY].Plant
''' </summary>
Public Class FormulationPricePlantContextEvaluator
    Implements Calculation.IVariableCell


    Private ReadOnly mMaterialDTO As FormulationMaterialDTO
    Private ReadOnly mPriceType As Decimal
    Private ReadOnly mIsDynamic As Boolean
    ''' <summary>
    ''' Used only in dynamic mode, as the plant that a fallback price record must match.
    ''' </summary>
    Private mFormulationBomHeaderLocation As Decimal

    Public ReadOnly Property Id As String Implements Calculation.IVariableCell.Id


    Public ReadOnly Property ObjectType As Calculation.CalculationObject Implements Calculation.IVariableCell.ObjectType
        Get
            Return CalculationObject.FormulationPrice
        End Get
    End Property

    Public Sub New(aMaterialDTO As FormulationMaterialDTO, aPriceType As Decimal, aFormulationBomHeaderLocation As Decimal, aIsDynamic As Boolean)

        mMaterialDTO = aMaterialDTO
        mPriceType = aPriceType
        mIsDynamic = aIsDynamic
        mFormulationBomHeaderLocation = aFormulationBomHeaderLocation

        Dim dynamicOrPlant As String = If(mIsDynamic, "Dynamic", "Plant")

        ' For MaterialUniqueID 42, price type 3 and non-dynamic mode this yields
        ' "Material_42].Prices[3].Plant".
        Id = $"Material_{mMaterialDTO.MaterialUniqueID}].Prices[{mPriceType}].{dynamicOrPlant}"

    End Sub


    Public Function AtIndex(aIndex As Integer) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.AtIndex

        If mMaterialDTO.Prices IsNot Nothing Then

            Dim plantLO As Decimal

            ' The integer index becomes a decimal plant number so it can be compared with the
            ' decimal plant fields of the price records.
            If Decimal.TryParse(aIndex.ToString(), plantLO) Then

                Dim priceDTO As FormulationPriceDTO

                If mIsDynamic Then

                    ' Dynamic mode ignores the index and takes the first dynamic record of this
                    ' price type.
                    priceDTO = mMaterialDTO.Prices.FirstOrDefault(Function(x) x.IsDynamic AndAlso mPriceType = x.PriceType)
                    ' The fallback runs only when no dynamic record of this type exists, so in
                    ' practice it matches a non-dynamic record whose PlantLO equals the BOM header
                    ' location.
                    If priceDTO Is Nothing Then priceDTO = mMaterialDTO.Prices.FirstOrDefault(Function(x) CBool(If(x.IsDynamic, x.DynamicPlant = mFormulationBomHeaderLocation, x.PlantLO = mFormulationBomHeaderLocation)) AndAlso mPriceType = x.PriceType)

                Else

                    ' For index 1200 this matches a non-dynamic record with PlantLO 1200, or a
                    ' dynamic record with DynamicPlant 1200, of the same price type. The first
                    ' match in list order wins.
                    priceDTO = mMaterialDTO.Prices.FirstOrDefault(Function(x) CBool(If(x.IsDynamic, x.DynamicPlant = plantLO, x.PlantLO = plantLO)) AndAlso x.PriceType = mPriceType)

                End If

                If priceDTO IsNot Nothing Then Return New FormulationPriceValueEvaluator(mMaterialDTO, priceDTO, mIsDynamic)

            End If

        End If

        ' Reached when Prices is Nothing or no record matches, so an unknown plant surfaces as a
        ' missing index operator.
        Throw New NoIndexOperatorException()

    End Function

    Public Function GetCellDTO() As RnD.Common.Interfaces.BaseDTO Implements Calculation.IVariableCell.GetCellDTO
        ' Returns the material, not a price record, since no price is chosen at this level.
        Return mMaterialDTO
    End Function


    Public Function GetProperty(aProperty As String) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.GetProperty
        ' A price record must be selected by index before any property can be read.
        Throw New NoPropertyOperatorException()
    End Function


    Public Function GetStringProperty(aProperty As String) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.GetStringProperty
        Throw New NoSpecificPropertyException(aProperty)
    End Function

    Public Function GetValue() As IValueType Implements Calculation.IVariableCell.GetValue
        Throw New NoTerminalValueException
    End Function

End Class


''' <summary>
''' Used to evaluate formulation material price on plant and price type, i.e. Material_XXX.Prices[YYY].Plant.ZZZ
''' </summary>
Public Class FormulationPriceValueEvaluator
    Implements Calculation.IVariableCell

    Private ReadOnly mMaterialDTO As FormulationMaterialDTO
    Private ReadOnly mFormulationPriceDTO As FormulationPriceDTO
    Private ReadOnly mIsDynamic As Boolean

    Public ReadOnly Property Id As String Implements Calculation.IVariableCell.Id

    Public ReadOnly Property ObjectType As Calculation.CalculationObject Implements Calculation.IVariableCell.ObjectType
        Get
            Return CalculationObject.FormulationPrice
        End Get
    End Property

    Public Sub New(aMaterialDTO As FormulationMaterialDTO, aFormulationPriceDTO As FormulationPriceDTO, aIsDynamic As Boolean)

        mMaterialDTO = aMaterialDTO
        mFormulationPriceDTO = aFormulationPriceDTO
        mIsDynamic = aIsDynamic

        Dim dynamicOrPlant As String = If(mIsDynamic, "Dynamic", "Plant")

        ' DirectCast throws InvalidCastException unless the material is a
        ' FormulationMaterialHeaderDTO at runtime. The bracketed plant is always PlantLO, even for
        ' dynamic records, e.g. "Material_42].Prices[3].Plant[1200]".
        Id = $"Material_{DirectCast(mMaterialDTO, FormulationMaterialHeaderDTO).MaterialUniqueID}].Prices[{mFormulationPriceDTO.PriceType}].{dynamicOrPlant}[{mFormulationPriceDTO.PlantLO}]"

    End Sub

    Public Function AtIndex(aIndex As Integer) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.AtIndex
        ' The price record is already fixed, so no further indexing applies.
        Throw New NoIndexOperatorException()
    End Function


    Public Function GetCellDTO() As RnD.Common.Interfaces.BaseDTO Implements Calculation.IVariableCell.GetCellDTO
        Return mMaterialDTO
    End Function

    Public Function GetProperty(aProperty As String) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.GetProperty

        ' Only these two names resolve. Each call wraps the DTO's current value in a new numeric
        ' cell.
        Select Case aProperty

            Case "Price"
                Return New PrimitiveCellEvaluator(New NumericValue(mFormulationPriceDTO.Price))

            Case "ContributedPrice"
                Return New PrimitiveCellEvaluator(New NumericValue(mFormulationPriceDTO.ContributedPrice))

            Case Else
                Throw New NoSpecificPropertyException(aProperty)

        End Select

    End Function

    Public Function GetStringProperty(aProperty As String) As Calculation.IVariableEvaluator Implements Calculation.IVariableCell.GetStringProperty
        Throw New NoPropertyOperatorException()
    End Function


    Public Function GetValue() As IValueType Implements Calculation.IVariableCell.GetValue
        ' A numeric value is obtained only through GetProperty, never from this cell directly.
        Throw New NoTerminalValueException
    End Function

End Class

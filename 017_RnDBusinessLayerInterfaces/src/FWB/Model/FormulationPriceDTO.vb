' Adds plant context, description and dynamic-plant data to the price values inherited from
' FormulationPriceValuesDTO.
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums

Namespace FWB.Model

Public Class FormulationPriceDTO : Inherits FormulationPriceValuesDTO

    Public Property PlantContext As String

    Public Property PriceTypeDescription As String
    Public Property MaterialUniqueID As Decimal
    Public Property IsDynamic As Boolean = False
    Public Property DynamicPlant As Decimal?
    Public Property LogHistory As NullableBool
    ''' <summary>
    ''' Parameterless constructor used by Json.NET when it deserializes.
    ''' </summary>
    <JsonConstructor>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Links the price to its owning material and calculator, so that later Price changes can
    ''' trigger recalculation.
    ''' </summary>
    Public Sub New(aParentMat As FormulationMaterialDTO, aQtyCalculator As IFormulationQuantityCalculations)
        Me.MaterialObject = aParentMat
        Me.SetQuantityCalculator(aQtyCalculator)
    End Sub
End Class

End Namespace

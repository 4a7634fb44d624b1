' Holds a material's price values and, whenever Price is assigned, asks the formulation's quantity
' calculator to recalculate price quantities for this price type and plant. The calculator comes
' from this object's own handler base when that is set, otherwise from the owning MaterialObject.
' ClearDataBeforeCopy detaches MaterialObject into a dictionary keyed by its property name and
' RestoreDataAfterCopy puts it back, so a copy made between the two calls carries no
' back-reference to the material.
Imports System.Linq.Expressions
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.Common
Imports RnD.Common.Interfaces

Namespace FWB.Model

Public Class FormulationPriceValuesDTO
    Inherits FWBQuantityCalculatorHandlerWithBase
    Implements IHasPriceValuesAndCalculatedValues, IHasSpecialCopy

    Public Property ID As Decimal
    Public Property PriceType As Decimal
    Public Property PlantLO As Decimal
    Public Property MinTotalForSolver As Double?
    Public Property MaxTotalForSolver As Double?
    Public Property SolverObjective As String
    ''' <summary>
    ''' Excluded from JSON, so a serialized price does not embed its owning material.
    ''' </summary>
    <JsonIgnore>
    Public Property MaterialObject As FormulationMaterialDTO
    Private mPrice As Nullable(Of Double)
    ''' <summary>
    ''' Lookup order is the base's own calculator when its pointer is non-zero, then the material's
    ''' calculator, then Nothing; with Nothing the Price setter skips recalculation.
    ''' </summary>
    Public Overrides Function GetQuantityCalculator() As IFormulationQuantityCalculations
        If Me.QuantityCalculatorPtr <> IntPtr.Zero Then 'This should never happen in a FormulationPrice
            Return MyBase.GetQuantityCalculator()
        ElseIf Me.MaterialObject IsNot Nothing Then
            Return MaterialObject.GetQuantityCalculator()
        End If
        Return Nothing
    End Function

    Public Function ClearDataBeforeCopy() As Dictionary(Of String, Object) Implements IHasSpecialCopy.ClearDataBeforeCopy
        Dim dic As New Dictionary(Of String, Object)

        ' The key is the MaterialObject property name, which RestoreDataAfterCopy matches by that
        ' same name.
        dic.Add(Utils.GetPropertyName(Of FormulationMaterialDTO)(Function() Me.MaterialObject), Me.MaterialObject)

        Me.MaterialObject = Nothing
        Return dic
    End Function

    ''' <summary>
    ''' Only the entry whose key matches the MaterialObject property name is restored; other keys
    ''' are ignored, and a null or empty dictionary changes nothing.
    ''' </summary>
    Public Sub RestoreDataAfterCopy(aData As Dictionary(Of String, Object)) Implements IHasSpecialCopy.RestoreDataAfterCopy
        If aData IsNot Nothing AndAlso aData.Any Then
            Dim k As String
            For Each k In aData.Keys
                If k = Utils.GetPropertyName(Of FormulationMaterialDTO)(Function() Me.MaterialObject) Then
                    Me.MaterialObject = CType(aData(k), FormulationMaterialDTO)
                End If
            Next
        End If
    End Sub

    Public Property Price As Nullable(Of Double) Implements IHasPriceValuesAndCalculatedValues.Price
        Get
            Return mPrice
        End Get
        Set(aNewPrice As Nullable(Of Double))
            ' The value is stored before the calculation below starts, so the calculation can read
            ' the new price.
            mPrice = aNewPrice
            Dim qtyCal As IFormulationQuantityCalculations = Me.GetQuantityCalculator()
            ' Skipped while a calculation is already running, so a price written during that run
            ' does not start another one.
            If qtyCal IsNot Nothing AndAlso Not qtyCal.CalculationInProcess Then
                Dim lPriceId As New FormulationPriceIdentifier With {
                    .PriceType = PriceType,
                    .PlantLO = PlantLO
                }
                qtyCal.CalculatePriceQuantities(lPriceId, MaterialObject, Nothing)
            End If


        End Set
    End Property
    Public Property Discount As Nullable(Of Decimal) Implements IHasPriceValuesAndCalculatedValues.Discount
    Public Property ContributedPrice As Nullable(Of Double) Implements IHasPriceValuesAndCalculatedValues.ContributedPrice
    Public Property RolledupPrice As Nullable(Of Double) Implements IHasPriceValuesAndCalculatedValues.RolledupPrice
    Public Property ResolvedPrice As Nullable(Of Double) Implements IHasPriceValuesAndCalculatedValues.ResolvedPrice

    Public Sub New()
    End Sub
End Class

End Namespace

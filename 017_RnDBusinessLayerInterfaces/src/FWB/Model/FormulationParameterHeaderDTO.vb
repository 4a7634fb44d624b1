' Defines the shared base for formulation parameters and calculated parameters, each tied to an
' owning material through MaterialObject. To find a quantity calculator, a parameter first uses
' one set on itself and otherwise falls back to its material's calculator. Setting Quantity on a
' plain parameter asks that calculator to recompute the material's parameter quantities, unless a
' calculation is already running. MaterialObject is left out of JSON and is detached before a copy
' and reattached after it through the IHasSpecialCopy pair. ClearDataBeforeCopy must therefore run
' first, and its dictionary must be passed to RestoreDataAfterCopy.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation

Namespace FWB.Model

Public Class FormulationParameterHeaderDTO
    Inherits FWBQuantityCalculatorHandlerWithBase
    Implements IHasSpecialCopy
    <Global.RnD.Common.Attributes.IgnoreCompareAttribute>
    <MaxRangeDecimal(12)>
    Public Property Request As Decimal
    <MaxRangeDecimal(12)>
    Public Property ParameterID As Decimal
    <MaxRangeDecimal(12)>
    Public Property ParameterVersion As Decimal
    <MaxRangeDecimal(5)>
    Public Property ParameterSequence As Decimal
    <MaxRangeDecimal(38)>
    Public Property MaterialUniqueID As Decimal

    <JsonIgnore()>
    Public Property MaterialObject As FormulationMaterialDTO

    <MaxLength(20)>
    Public Property ShortDescription As String

    ''' <summary>
    ''' Returns this object's own calculator when its pointer field is non-zero, otherwise the
    ''' owning material's calculator, and Nothing when neither is available.
    ''' </summary>
    Public Overrides Function GetQuantityCalculator() As IFormulationQuantityCalculations
        If QuantityCalculatorPtr <> IntPtr.Zero Then
            Return MyBase.GetQuantityCalculator()
        ElseIf MaterialObject IsNot Nothing Then
            Return MaterialObject.GetQuantityCalculator
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Stores MaterialObject under its property name and then clears it; the returned dictionary is
    ''' exactly what RestoreDataAfterCopy expects back.
    ''' </summary>
    Public Function ClearDataBeforeCopy() As Dictionary(Of String, Object) Implements IHasSpecialCopy.ClearDataBeforeCopy
        Dim res = New Dictionary(Of String, Object)

        res.Add(Utils.GetPropertyName(Of FormulationMaterialDTO)(Function() MaterialObject), MaterialObject)
        MaterialObject = Nothing

        Return res
    End Function

    Public Sub RestoreDataAfterCopy(aData As Dictionary(Of String, Object)) Implements IHasSpecialCopy.RestoreDataAfterCopy
        ' A Nothing or empty dictionary leaves MaterialObject unchanged, and only the key matching
        ' the MaterialObject property name is restored, so any other key is ignored.
        If (aData IsNot Nothing) AndAlso (aData.Any) Then
            For Each key In aData.Keys
                If (key = Utils.GetPropertyName(Of FormulationMaterialDTO)(Function() MaterialObject)) Then
                    MaterialObject = aData(key)
                End If
            Next
        End If
    End Sub


#Region "Properties filled by RollUp Calculation: FWB.Formulation.FormulationRollUpCalculation.vb"
    Private mQuantity As Double?
    Public Property Quantity As Double?
        Get
            Return mQuantity
        End Get
        Set(value As Double?)
            ' The field is updated first. Recalculation then runs only for FormulationParameterDTO
            ' instances, not for calculated parameters, and it is skipped while the calculator
            ' reports CalculationInProcess.
            mQuantity = value
            Dim lQtyCalculator As IFormulationQuantityCalculations = GetQuantityCalculator()
            If (lQtyCalculator IsNot Nothing) AndAlso Not lQtyCalculator.CalculationInProcess Then
                If TypeOf Me Is FormulationParameterDTO Then
                    lQtyCalculator.CalculateParameterQuantities(MaterialObject)
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' These are plain auto-properties, so unlike Quantity, setting them triggers no recalculation.
    ''' </summary>
    Public Property ResolvedQuantity As Double?
    Public Property RolledupQuantity As Double?
    Public Property ContributedQuantity As Double?
    Public Property MinTotalForSolver As Double?
    Public Property MaxTotalForSolver As Double?
    Public Property SolverObjective As String
#End Region

    <MaxLength(80)>
    Public Property Unit As String
    <MaxLength(40)>
    Public Property Format As String
    Public Property LogHistory As Enums.NullableBool
End Class

<YAXLib.YAXSerializeAsAttribute("FormulationParameters")>
Public Class FormulationParameterDTO
    Inherits FormulationParameterHeaderDTO

    <JsonConstructor>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Links the parameter to its owning material and hands it a calculator; GetQuantityCalculator
    ''' falls back to the material's calculator when none is held here.
    ''' </summary>
    Public Sub New(aParentMat As FormulationMaterialDTO, aQtyCalculator As IFormulationQuantityCalculations)
        MaterialObject = aParentMat
        SetQuantityCalculator(aQtyCalculator)
    End Sub
    <MaxLength(40)>
    Public Property Header As String
    <MaxRangeDecimal(12)>
    Public Property InfoCard As Decimal
    <MaxRangeDecimal(9)>
    Public Property InfoCardNode As Decimal
    <MaxRangeDecimal(9)>
    Public Property InfoFieldNode As Decimal

End Class

''' <summary>
''' Extends a full parameter definition with a list of value strings.
''' </summary>
Public Class SelectedParameter
    Inherits ParameterDefinitionFullDTO
    Public Property ValueField As List(Of String)
End Class

<YAXLib.YAXSerializeAsAttribute("FormulationCalculatedParameter")>
Public Class FormulationCalculatedParameterDTO
    Inherits FormulationParameterHeaderDTO

    <JsonConstructor>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Same linking as for FormulationParameterDTO, but setting Quantity on this type never starts
    ''' a recalculation.
    ''' </summary>
    Public Sub New(aParentMat As FormulationMaterialDTO, aQtyCalculator As IFormulationQuantityCalculations)
        MaterialObject = aParentMat
        SetQuantityCalculator(aQtyCalculator)
    End Sub
    <MaxLength(4000)>
    Public Property CalculationFormula As String

    <MaxLength(2000)>
    Public Property ValueS As String

    ''' <summary>
    ''' Builds a dotted path from the request, material and parameter IDs; for example, Request 5,
    ''' MaterialUniqueID 12 and ParameterID 7 give RQ_5.Material_12.CalculatedParameter_7.
    ''' </summary>
    Public Overrides Function GetIdentifier() As String
        Return $"RQ_{Request}.Material_{MaterialUniqueID}.CalculatedParameter_{ParameterID}"
    End Function

End Class

End Namespace

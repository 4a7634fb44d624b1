' Gathers the five result lists of a calculation run into one object. A base class lets a DTO keep
' a quantity calculator as a GCHandle pointer instead of an object reference.
' SetQuantityCalculator must run before GetQuantityCalculator can return anything.
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Model
Imports RnD.Common.Interfaces

Public Class FwbCalculationsResultsDTO
    Property MaterialsResults As List(Of FormulationMaterialCalculationResultDTO)
    Property CalculatedParametersResults As List(Of FwbCalculationResultDTO)
    Property ParametersResults As List(Of FormulationParameterCalculationResultDTO)
    Property PricesResults As List(Of FormulationPriceCalculationResultDTO)
    Property RolledupComponentsResults As List(Of FormulationRolledupComponentCalculationResultDTO)
End Class

Public MustInherit Class FWBQuantityCalculatorHandlerWithBase
    Inherits BaseDTO

#Region "fieldDeclarations"
    ''' <summary>
    ''' Left out of JSON, because a handle pointer has no meaning outside the running process.
    ''' </summary>
    <JsonIgnoreAttribute>
    Protected QuantityCalculatorPtr As IntPtr
#End Region

#Region "Public methods"
    Public Overridable Function GetQuantityCalculator() As IFormulationQuantityCalculations
        ' IntPtr.Zero means no calculator has been set yet, so Nothing is returned.
        If QuantityCalculatorPtr = IntPtr.Zero Then
            Return Nothing
        Else
            ' Resolves the handle back to its object, and DirectCast raises InvalidCastException
            ' if that object does not implement IFormulationQuantityCalculations.
            Return DirectCast(System.Runtime.InteropServices.GCHandle.FromIntPtr(QuantityCalculatorPtr).Target, IFormulationQuantityCalculations)
        End If
    End Function

    Public Sub SetQuantityCalculator(ByVal aQtyCalculator As IFormulationQuantityCalculations)
        ' Stores the pointer the calculator supplies, which GetQuantityCalculator later reads
        ' through GCHandle.FromIntPtr.
        QuantityCalculatorPtr = aQtyCalculator.GetPointer
    End Sub
#End Region
End Class

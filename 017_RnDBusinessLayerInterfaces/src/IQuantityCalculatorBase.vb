' Calculates quantities over a material tree. T must implement the parent-and-child interface with
' itself as both type arguments, so every node the calculator reaches is of the same type.
Imports System.ServiceModel
Imports RnD.Common.Interfaces

Public Interface IQuantityCalculatorBase(Of T As IHasQuantitiesIdentifiersParentAndChildren(Of T, T))

    Sub CalculateReScaledQuantities(aMaterial As T)
    ''' <summary>
    ''' aRecursive defaults to True when omitted, here and in the rolled-up calculation.
    ''' </summary>
    Sub CalculateRelativeQuantities(aMaterial As T, Optional aRecursive As Boolean = True)
    Sub CalculateMaterialRolledUpQuantities(aMaterial As T, Optional aRecursive As Boolean = True)

    Property CalculationInProcess() As Boolean
    Property CalculationsEnabled() As Boolean

    Sub SuspendCalculations()
    Sub ResumeCalculations()
    Sub DisableCalculations()
    Sub EnableCalculations()
End Interface

' Calculation state of a cell: flags for resolved, failed and recalculation, with SetResult or
' CalculationFailed ending each evaluation.
Namespace Calculation
Public Interface ICanBeCalculated
    Inherits Global.RnD.Calculation.ICellBase

    ReadOnly Property Resolved As Boolean
    ReadOnly Property Failed As Boolean
    ReadOnly Property RecalculationNeeded As Boolean

    ReadOnly Property FailedAfterRecalculate As Boolean
    ''' <summary>
    ''' set a result
    ''' </summary>
    Sub SetResult(aResult As IValueType)

    Sub CalculationFailed()
End Interface
End Namespace

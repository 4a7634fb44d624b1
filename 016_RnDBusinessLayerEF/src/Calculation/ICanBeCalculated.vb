Namespace Calculation
Public Interface ICanBeCalculated

    ''' <summary>
    ''' This is read-only here, so only the implementation sets it.
    ''' </summary>
    ReadOnly Property FailedAfterRecalculate As Boolean
    ''' <summary>
    ''' set a result
    ''' </summary>
    Sub SetResult(aResult As IValueType)

    Sub CalculationFailed()
End Interface
End Namespace

Imports RnD.Calculation

Namespace Calculation
    ''' <summary>
    ''' One argument handed to the sheet's EvaluateFunction: its value and, for an identifier, the
    ''' name of the variable it was read from.
    ''' </summary>
    Public Class CellCalculationArgument
        Implements ICellCalculationArgument

        Public Property Value As IValueType Implements ICellCalculationArgument.Value
        Public Property ContextId As String Implements ICellCalculationArgument.ContextId
    End Class
End Namespace

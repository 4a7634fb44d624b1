' Holds one calculation argument as plain properties: the method cell it belongs to, a numeric
' value, a string value and a second numeric value, with no logic of its own.
Imports RnD.Common.Constants
Imports RnD.Common.Enums
Imports RnD.Messages.Common
Imports RnD.Calculation
Imports RnD.Common
Imports RnD.Model

Namespace Calculation
Public Class CalculationArgument
    Implements ICalculationArgument

    Public Property Context As IMethodCell Implements ICalculationArgument.Context

    Public Property Value As Double Implements ICalculationArgument.Value
    Public Property ValueS As String Implements ICalculationArgument.ValueS
    Public Property ValueR As Double Implements ICalculationArgument.ValueR

End Class

End Namespace

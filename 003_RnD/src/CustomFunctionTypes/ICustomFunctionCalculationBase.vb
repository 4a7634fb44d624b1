Imports RnD.Common.CustomFunctions
Imports RnD.Model

Namespace CustomFunctionTypes
    ''' <summary>
    ''' Base of the custom calculations of method cells.
    ''' </summary>
    Public Interface ICustomFunctionCalculationBase
        Inherits IBaseCustomFunction, IBaseCustomCalculation
    End Interface
End Namespace

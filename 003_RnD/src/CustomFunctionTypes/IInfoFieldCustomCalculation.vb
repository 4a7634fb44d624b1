Imports RnD.Common.CustomFunctions
Imports RnD.Model

Namespace CustomFunctionTypes
    ''' <summary>
    ''' Base of the custom calculations of info fields (numeric and string).
    ''' </summary>
    Public Interface IInfoFieldCustomCalculation
        Inherits IBaseCustomFunction, IBaseCustomCalculation
    End Interface
End Namespace

Imports RnD.Common.CustomFunctions

Namespace CustomFunctionTypes
    ''' <summary>
    ''' Base of the custom functions a button runs (action and select dialog).
    ''' </summary>
    Public Interface IButton
        Inherits IBaseCustomFunction
    End Interface
End Namespace

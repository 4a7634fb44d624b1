' Custom calculation on a parameter passed ByRef, so the implementation may replace the caller's
' reference.
Imports RnD.Model

Namespace CustomFunctionTypes
  Public Interface ICustomParameterCalculation
    Inherits RnD.Common.CustomFunctions.IBaseCustomFunction

    Sub Execute(ByRef aParameter As IParameter)

  End Interface
End Namespace

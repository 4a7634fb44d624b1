' Receives a method cell and its method, and returns an IMethod.
Namespace CustomFunctionTypes
  Public Interface ICustomFunctionCalculationPostBack
    Inherits Common.CustomFunctions.IBaseCustomFunction

    Function Execute(aMethodCell As Model.IMethodCell, aMethod As Model.IMethod) As Model.IMethod
  End Interface
End Namespace

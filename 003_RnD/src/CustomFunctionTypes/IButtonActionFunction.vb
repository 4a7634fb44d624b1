' Button action that runs either from an info field and its card, or from a method cell and its
' method.
Imports RnD.Model

Namespace CustomFunctionTypes
  Public Interface IButtonActionFunction
    Inherits IButton

    Function Execute(ByVal aInfoField As IInfoField, ByVal aInfoCard As IInfoCard) As IButtonResult
    Function Execute(ByVal aMethodCell As IMethodCell, ByVal aMethod As IMethod) As IButtonResult
  End Interface
End Namespace

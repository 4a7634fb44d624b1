Imports RnD.Model.Interfaces

Namespace CustomFunctionTypes
  ''' <summary>
  ''' Custom Function for Checking a specific object.
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface ICustomFunctionalAccessRightsEvaluator
    Inherits Common.CustomFunctions.IBaseCustomFunction

    ''' <summary>
    ''' Checks the specified mobject
    ''' </summary>
    ''' <param name="aInstance">The mobject to check.</param>
    ''' <returns>A boolean indicating if the check was successfull.</returns>
    ''' <remarks></remarks>
    Function Check(ByVal aInstance As ICustomizationObjectWithLifeCycle) As Boolean

  End Interface
End Namespace

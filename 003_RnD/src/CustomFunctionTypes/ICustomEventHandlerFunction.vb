Imports RnD.Common.CustomFunctions
Imports RnD.Model

Namespace CustomFunctionTypes
  ''' <summary>
  ''' Returns nothing. All event information arrives through the single context object.
  ''' </summary>
  Public Interface ICustomEventHandlerFunction
    Inherits IBaseCustomFunction

    ''' <summary>
    ''' Executes the custom functionality, passed to this function by the EventHandler Agent.
    ''' </summary>
    ''' <param name="aContext">Object that contains Infos about the occured Event.</param>
    ''' <remarks></remarks>
    Sub Execute(ByVal aContext As ICustomContext)

  End Interface

End Namespace

Imports RnD.Common.CustomFunctions
Imports RnD.Common.Model
Imports RnD.Model

Namespace CustomFunctionTypes
  ''' <summary>
  ''' Metadata and execution are separate calls. Execute receives a list, so one call can cover
  ''' several customization objects.
  ''' </summary>
  Public Interface ICustomActionBarButton
    Inherits IBaseCustomFunction

    ''' <summary>
    ''' Method to fill the metadata
    ''' </summary>
    ''' <returns>Returns the button configuration metadata</returns>
    ''' <remarks></remarks>
    Function GetActionBarButtonMetadata() As ActionBarButtons.ActionBarButtonMetadata


    ''' <summary>
    ''' Executes the button actions
    ''' </summary>
    ''' <param name="aCustomisationObject"></param>
    ''' <returns>
    ''' Returns the axecution result
    '''   * Success : boolean value which determines if the execution is successfull
    '''   * Message : optional message to show
    '''   * UrlToOpen : optional url that will be opened when the function is done
    ''' </returns>
    ''' <remarks></remarks>
    Function Execute(ByVal aCustomisationObject As List(Of ICustomizationObject)) As ActionBarButtons.ActionBarButtonResult


  End Interface
End Namespace

Imports RnD.Common
Imports RnD.Model.BaseTypes

Namespace Model
''' <summary>
''' Argument values are strings, so numbers or ids passed through a button result must be converted
''' by the receiver.
''' </summary>
Public Interface IButtonResult : Inherits ISynchronizable
    ''' <summary>
    ''' Buttonclick parent object
    ''' </summary>
    ''' <returns></returns>
    Property ButtonParent As ICustomizationObject
    ''' <summary>
    ''' Function name of Buttonclick
    ''' </summary>
    ''' <returns></returns>
    Property FunctionName As String
    ''' <summary>
    ''' Buttonclick 'standardAction' (show InfoCards window, show Planning calendar)
    ''' </summary>
    ''' <returns></returns>
    Property StandardAction As Enums.ButtonStandardAction
    ''' <summary>
    ''' Buttonclick arguments
    ''' </summary>
    ''' <returns></returns>
    Property Arguments As List(Of IButtonResultArgument)
End Interface
End Namespace

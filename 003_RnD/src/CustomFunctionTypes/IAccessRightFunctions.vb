Imports RnD.Model

Namespace CustomFunctionTypes
  ''' <summary>
  ''' Interface that can be used, when a customer has the need to have an initial set of Access Rights implemented by them.
  ''' </summary>
  Public Interface IAccessRightFunctions
    Inherits Common.CustomFunctions.IBaseCustomFunction

    ''' <summary>
    ''' Called per object type and returns the initial access rights for that type.
    ''' </summary>
    Function GetConfigurationalInitialAccessRights(ByVal aObjectType As Common.Enums.ObjectType) As List(Of IAccessRight)
  End Interface
End Namespace

' Returns a code mask string for an object type. A parent object type and a prefix mask may
' optionally be given.
Imports RnD.Model

Namespace CustomFunctionTypes
  Public Interface ICustomCodeMask
    Inherits Common.CustomFunctions.IBaseCustomFunction
    Function GetCodeMask(ByVal aObjectType As String, Optional ByVal aParentObjectType As String = Nothing, Optional aPrefixCodeMask As String = Nothing) As String

  End Interface
End Namespace

' Custom filter that takes a list of RndvStPp rows and task context key values, and returns a
' resulting RndvStPp list.
Namespace CustomFunctionTypes
  Public Interface IContextKeyFilterFunction
    Inherits RnD.Common.CustomFunctions.IBaseCustomFunction

    Function Filter(aRndvStPps As List(Of RnD.Model.EF.RndvStPp), aTaskKeyValues As List(Of RnD.Model.IContextKeyValue)) As List(Of RnD.Model.EF.RndvStPp)

  End Interface
End Namespace

' Defines a custom function that evaluates a typed context to a Boolean result.
Imports RnD.Common.CustomFunctions


Namespace Model
    Public Interface ICustomCondition(Of T As ICustomContext)
        Inherits IBaseCustomFunction

        Function Execute(ByVal aContext As T) As Boolean
    End Interface
End Namespace

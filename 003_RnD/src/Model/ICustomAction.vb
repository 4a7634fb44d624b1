' Defines a custom function that runs against a typed context and returns nothing.
Imports RnD.Common.CustomFunctions


Namespace Model
    Public Interface ICustomAction(Of T As ICustomContext)
        Inherits IBaseCustomFunction

        Sub Execute(ByVal aContext As T)
    End Interface
End Namespace

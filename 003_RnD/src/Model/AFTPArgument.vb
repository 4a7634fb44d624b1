' Enumerates argument kinds: sample type id, context, five context keys and location.
Imports RnD.Common
Imports RnD.Model.Interfaces

Namespace Model

Public Enum AFTPArgument
    SampleTypeId
    Context
    ContextKey1
    ContextKey2
    ContextKey3
    ContextKey4
    ContextKey5
    Location
End Enum

End Namespace

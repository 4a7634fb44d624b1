' Declares a single Load operation that acts on a supplied IBaseDTO and returns nothing.
Imports RnD.Common.Interfaces

Namespace Common
    Public Interface IUserNameLoader
        Sub Load(aDTO As IBaseDTO)
    End Interface
End Namespace

Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces

Namespace Stubs.Interfaces

    ''' <summary>
    ''' A stub that a savable business object saves: what is to be done with it, its node number
    ''' among its siblings, and the errors that kept it from being saved.
    ''' </summary>
    Public Interface ISavableStub
        Inherits IBaseStub

        Property ModifyFlag As ModifyFlag
        Property NodeNumber As Decimal
        Property ErrorContainer As ErrorContainer
    End Interface

End Namespace

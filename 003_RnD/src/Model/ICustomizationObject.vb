' Lets an object receive the IAPI instance it works through.
Imports RnD.API

Namespace Model
    Public Interface ICustomizationObject
        Sub SetAPIInstance(ByVal aApi As IAPI)

    End Interface
End Namespace

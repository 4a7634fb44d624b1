' Exposes the standard customization object that owns this one.
Namespace Model

    Public Interface ICustomizationObjectWithParent
        Inherits ICustomizationObject


        ReadOnly Property ParentInstance() As IStandardCustomizationObject

    End Interface

End Namespace

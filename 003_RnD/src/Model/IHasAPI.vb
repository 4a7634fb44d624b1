' Customization objects that expose an associated API object through a read-only property.
Namespace Model
    Namespace BaseTypes
        Public Interface IHasAPI
            Inherits ICustomizationObject
            ReadOnly Property API As API.IAPI
        End Interface
    End Namespace
End Namespace

' Exposes the BaseDTO an object wraps; the interface is visible only inside its assembly.
Imports RnD.Common.Interfaces

Namespace Model
    Friend Interface IHasInternalDTO(Of T As BaseDTO)
        ReadOnly Property InternalDTO() As T

    End Interface
End Namespace

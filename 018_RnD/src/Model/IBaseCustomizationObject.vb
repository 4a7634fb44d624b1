' Exposes a customization object's current DTO and its initial snapshot, both as IBaseDTO.
#Region "Imports"

Imports RnD.Common.Interfaces

#End Region

Namespace Model

    Public Interface IBaseCustomizationObject
        ReadOnly Property InternalDTO() As IBaseDTO
        ReadOnly Property InitialInternalDTO() As IBaseDTO
    End Interface

End Namespace

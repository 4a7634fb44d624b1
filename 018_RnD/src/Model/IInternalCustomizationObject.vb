' Adds an entity and, looked up by property name, an action that takes an entity and a DTO.
#Region "Imports"

Imports RnD.Common
Imports RnD.Common.Interfaces

#End Region

Namespace Model

    Public Interface IInternalCustomizationObject
        Inherits IBaseCustomizationObject

        Property Entity() As IEntity

        Function GetPropertyMapping(aPropertyName As String) As Action(Of IEntity, IBaseDTO)

    End Interface

End Namespace

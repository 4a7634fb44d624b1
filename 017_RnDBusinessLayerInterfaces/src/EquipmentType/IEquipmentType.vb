Imports RnD.BusinessLayer.Interfaces.Model

Namespace EquipmentType
    ''' <summary>
    ''' Equipment types are keyed by a single Decimal id with no version, unlike equipment.
    ''' UpdateEquipmentType still needs both the new and the old DTO.
    ''' </summary>
    Public Interface IEquipmentType

        ''' <summary>
        ''' Creates new draft equipment type,
        ''' </summary>
        Function CreateEquipmentType() As EquipmentTypeFullDto

        ''' <summary>
        ''' Loads from DB full instance of equipment type with given id
        ''' </summary>
        ''' <param name="aEquipmentTypeId">Id of equipment type</param>
        Function GetFull(ByVal aEquipmentTypeId As Decimal) As EquipmentTypeFullDto

        ''' <summary>
        ''' Updates existing EquipmentType
        ''' </summary>
        ''' <param name="aNewEquipmentType">New version of EquipmentType</param>
        ''' <param name="aOldEquipmentType">Old version of EquipmentType</param>
        Sub UpdateEquipmentType(aNewEquipmentType As EquipmentTypeFullDto, aOldEquipmentType As EquipmentTypeFullDto)

    End Interface

End Namespace

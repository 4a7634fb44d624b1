Imports RnD.BusinessLayer.Interfaces.Model

Namespace EquipmentType
    ''' <summary>
    ''' The type id is nullable, so an implementation must define the result when it is Nothing.
    ''' </summary>
    Public Interface IEquipmentTypeEquipments

        ''' <summary>
        ''' Get the list of DTOs of equipments linked with the specific equipment type
        ''' </summary>
        ''' <param name="aEquipmentTypeId">The id of the equipment type, used to select the links </param>
        ''' <returns>The list with the Dtos </returns>
        Function GetAssignedEquipments(aEquipmentTypeId As Decimal?) As IEnumerable(Of EquipmentTypeLinkDTO)


    End Interface
End Namespace

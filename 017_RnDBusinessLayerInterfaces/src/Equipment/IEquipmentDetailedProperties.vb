Imports RnD.BusinessLayer.Interfaces.Model

Namespace Equipment
    ''' <summary>
    ''' Returns EquipmentProperty items, not DTOs. Id and version are both nullable, so an
    ''' implementation must handle Nothing for either.
    ''' </summary>
    Public Interface IEquipmentDetailedProperties

        ''' <summary>
        ''' Loads from DB detailed properties of specified equipment
        ''' </summary>
        ''' <param name="aEquipmentId">Id of equipment to get</param>
        ''' <param name="aEquipmentVersion">Version of equipment to get</param>
        Function GetDetailedProperties(aEquipmentId As Decimal?,
                                       aEquipmentVersion As Decimal?) As IEnumerable(Of EquipmentProperty)

    End Interface
End Namespace

Imports RnD.BusinessLayer.Interfaces.Model

Namespace Equipment
    ''' <summary>
    ''' GetAssignedConstants needs a concrete id and version. GetConstants works on a sequence of
    ''' EquipmentConstantDTO rather than bare ids, and returns the same DTO type.
    ''' </summary>
    Public Interface IEquipmentConstants

        ''' <summary>
        ''' Get the list of constants used in the specific equipment component
        ''' </summary>
        ''' <param name="aEquipmentId">the specific equipment component</param>
        ''' <param name="aEquipmentVersion">the specific equipment component </param>
        ''' <returns>The list with the constants </returns>
        Function GetAssignedConstants(aEquipmentId As Decimal, aEquipmentVersion As Decimal) As IEnumerable(Of EquipmentConstantDTO)

        ''' <summary>
        ''' Get the names for a list of constants.
        ''' </summary>
        Function GetConstants(aConstantIds As IEnumerable(Of EquipmentConstantDTO)) As IEnumerable(Of EquipmentConstantDTO)

    End Interface
End Namespace

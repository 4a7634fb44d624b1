Imports RnD.BusinessLayer.Interfaces.Model

Namespace Equipment
    ''' <summary>
    ''' Id and version are nullable here, unlike IEquipment.GetFull. Each implementation defines the
    ''' result when either is Nothing.
    ''' </summary>
    Public Interface IEquipmentAccessRights

        ''' <summary>
        ''' Returns the list of AccessRightDTO headers of Equipment owner and sharing workgroups 
        ''' </summary>
        ''' <param name="aId">Id of equipment</param>
        Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)

    End Interface
End Namespace

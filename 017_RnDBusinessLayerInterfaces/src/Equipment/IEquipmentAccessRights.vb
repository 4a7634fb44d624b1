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

        ''' <summary>Saves the access rights: the new list against the old one.</summary>
        Function Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?) As Boolean

    End Interface
End Namespace

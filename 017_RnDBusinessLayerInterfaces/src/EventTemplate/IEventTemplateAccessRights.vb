Imports RnD.BusinessLayer.Interfaces.Model

Namespace EventTemplate
    ''' <summary>
    ''' Id and version are both nullable, matching IEquipmentAccessRights.GetHeaders.
    ''' </summary>
    Public Interface IEventTemplateAccessRights
        ''' <summary>
        ''' Returns the list of AccessRightDTO headers of Event template owner and sharing workgroups 
        ''' </summary>
        ''' <param name="aId">Id of event template</param>
        Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)
    End Interface
End Namespace

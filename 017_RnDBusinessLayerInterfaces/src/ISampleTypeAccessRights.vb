Imports RnD.BusinessLayer.Interfaces.Model
Public Interface ISampleTypeAccessRights

    ''' <summary>
    ''' Returns a loaded List rather than a query.
    ''' </summary>
    Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)

End Interface

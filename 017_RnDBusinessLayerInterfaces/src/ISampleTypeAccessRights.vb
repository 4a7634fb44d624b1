Imports RnD.BusinessLayer.Interfaces.Model
Public Interface ISampleTypeAccessRights

    ''' <summary>
    ''' Returns a loaded List rather than a query.
    ''' </summary>
    Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)

    ''' <summary>Saves the access rights: the new list against the old one.</summary>
    Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?)

End Interface

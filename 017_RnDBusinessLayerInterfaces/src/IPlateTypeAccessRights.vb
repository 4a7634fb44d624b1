Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IPlateTypeAccessRights

    ''' <summary>
    ''' Returns a List, so the rows are already loaded when the call returns.
    ''' </summary>
    Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)

    ''' <summary>Saves the access rights: the new list against the old one.</summary>
    Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aWtId As Decimal?, aWtVersion As Decimal?)

End Interface

Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolAccessRights

	''' <summary>
	''' Returns a loaded List, unlike the IQueryable attribute lookups.
	''' </summary>
	Function GetHeaders(aId As decimal?, aVersion As decimal?) As List(Of AccessRightDTO)

    ''' <summary>Saves the access rights: the new list against the old one.</summary>
    Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aPtId As Decimal?, aPtVersion As Decimal?)

End Interface

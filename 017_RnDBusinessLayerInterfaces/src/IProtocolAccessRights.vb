Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolAccessRights

	''' <summary>
	''' Returns a loaded List, unlike the IQueryable attribute lookups.
	''' </summary>
	Function GetHeaders(aId As decimal?, aVersion As decimal?) As List(Of AccessRightDTO)

End Interface

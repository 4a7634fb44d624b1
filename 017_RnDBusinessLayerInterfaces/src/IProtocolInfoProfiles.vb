' Returns the info profile links of one protocol version as a query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolInfoProfiles

    Function GetFullRelations(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As IQueryable(Of ProtocolInfoProfileDTO)

End Interface

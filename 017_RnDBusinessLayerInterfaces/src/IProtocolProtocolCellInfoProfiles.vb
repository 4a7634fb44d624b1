' Returns the protocol-cell info profile links of one protocol version as a query.
Imports RnD.BusinessLayer.Interfaces.Model
Public Interface IProtocolProtocolCellInfoProfiles

    'Functions


    Function GetFullRelations(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As IQueryable(Of ProtocolCellInfoProfileDTO)


End Interface

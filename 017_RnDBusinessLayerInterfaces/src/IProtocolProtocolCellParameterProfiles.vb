' Returns the protocol-cell parameter profile links of one protocol version as a query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolProtocolCellParameterProfiles


    'Functions
    Function GetFullRelations(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As IQueryable(Of ProtocolCellParameterProfileDTO)

End Interface

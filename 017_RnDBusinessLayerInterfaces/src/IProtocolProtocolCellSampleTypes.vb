' Returns the protocol-cell sample type links of one protocol version, in full form, as a query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolProtocolCellSampleTypes


    'Functions
    Function GetFullRelations(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As IQueryable(Of ProtocolCellSampleTypeFullDTO)


End Interface

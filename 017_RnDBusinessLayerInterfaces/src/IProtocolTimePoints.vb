' Returns the time points of one protocol version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolTimePoints


    'Functions
    Function GetFullRelations(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As IQueryable(Of ProtocolTimePointDTO)

End Interface

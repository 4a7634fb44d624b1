' Returns attribute headers of one protocol version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolAttributes

    'Functions
    Function GetHeaders(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As IQueryable(Of AttributeDTO)

End Interface

' Reads attribute headers for an info profile on a protocol; unlike the similar lookups, it takes
' no profile sequence.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolInfoProfileAttributes

    'Functions
    Function GetHeaders(aProtocolId As Decimal?, aProtocolVersion As Decimal?, aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?) As IQueryable(Of AttributeDTO)

End Interface

' Reads attribute headers for an info profile on a request template, keyed by both ids, both
' versions and the profile sequence.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IRequestTemplateInfoProfileAttributes

    'Functions
    Function GetHeaders(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?, aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?, aInfoProfileSequence As Decimal?) As IQueryable(Of AttributeDTO)

End Interface

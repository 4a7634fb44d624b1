' Returns attribute headers for one info profile on a sample type, keyed by both ids, versions and
' the profile sequence.
Imports RnD.BusinessLayer.Interfaces.Model
Public Interface ISampleTypeInfoProfileAttributes

    'Functions
    Function GetHeaders(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?, aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?, aInfoProfileSequence As Decimal?) As IQueryable(Of AttributeDTO)

End Interface

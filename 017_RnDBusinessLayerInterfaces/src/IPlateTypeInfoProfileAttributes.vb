' Returns attribute headers for one info profile attached to a plate type, addressed by profile
' id, version and sequence.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IPlateTypeInfoProfileAttributes

    'Functions
    Function GetHeaders(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?, aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?, aInfoProfileSequence As Decimal?) As IQueryable(Of AttributeDTO)

End Interface

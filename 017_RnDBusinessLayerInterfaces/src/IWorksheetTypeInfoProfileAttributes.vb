' Returns attribute headers for one info profile on a worksheet type, keyed by both ids, versions
' and the profile sequence.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IWorksheetTypeInfoProfileAttributes

    'Functions
    Function GetHeaders(aWorksheetTypeId As Decimal?, aWorksheetTypeVersion As Decimal?, aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?, aInfoProfileSequence As Decimal?) As IQueryable(Of AttributeDTO)

End Interface

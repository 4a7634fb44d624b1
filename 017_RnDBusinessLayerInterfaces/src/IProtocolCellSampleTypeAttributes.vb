' Reads attribute headers for a sample type in one protocol cell, addressed by protocol id,
' version, row, column and sequence, with attribute id and sequence as further nullable keys.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolCellSampleTypeAttributes

    'Functions
    Function GetHeaders(
        aProtocolId As Decimal?,
        aProtocolVersion As Decimal?,
        aProtocolRow As Decimal?,
        aProtocolColumn As Decimal?,
        aSequence As Decimal?,
        aAttributeId As Decimal?,
        aAttributeSequence As Decimal?
    ) As IQueryable(Of AttributeDTO)

End Interface

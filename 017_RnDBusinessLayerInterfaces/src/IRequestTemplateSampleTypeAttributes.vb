' Reads attribute headers for a sample type on a request template, keyed by template id and
' version plus sample type id, version and sequence.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IRequestTemplateSampleTypeAttributes

    'Functions
    Function GetHeaders(
        aRequestTemplateId As Decimal?,
        aRequestTemplateVersion As Decimal?,
        aSampleTypeId As Decimal?,
        aSampleTypeVersion As Decimal?,
        aSampleTypeSequence As Decimal?
    ) As IQueryable(Of AttributeDTO)

End Interface

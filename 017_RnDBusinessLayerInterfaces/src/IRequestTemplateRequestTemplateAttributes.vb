' Reads attribute headers for a child request template nested in a parent one, returned as a List
' rather than a query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IRequestTemplateRequestTemplateAttributes

    'Functions
    Function GetHeaders(aRequestTemplateId As Decimal, aRequestTemplateVersion As Decimal, aChildRequestTemplateId As Decimal, aChildRequestTemplateVersion As Decimal, aChildRequestTemplateSequence As Decimal?) As List(Of AttributeDTO)


End Interface

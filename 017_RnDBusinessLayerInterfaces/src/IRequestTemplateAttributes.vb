' Returns attribute headers of one request template version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model
Public Interface IRequestTemplateAttributes

    'Functions
    Function GetHeaders(aRequestTemplateId As decimal?, aRequestTemplateVersion As decimal?) As IQueryable(Of AttributeDTO)

End Interface

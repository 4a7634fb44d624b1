' Returns the child request template links of one request template version as a query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IRequestTemplateRequestTemplates


    'Functions
    Function GetFullRelations(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?) As IQueryable(Of RequestTemplateRequestTemplateFullDTO)


End Interface

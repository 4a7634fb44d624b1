' Queries the sample types of a request template. It returns the sample types in full and the link
' rows in full or header form. A parameterless call returns request templates with their sample
' types.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IRequestTemplateSampleTypes

    'Functions
    Function GetFull(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?) As IQueryable(Of SampleTypeFullDTO)
    ''' <summary>
    ''' Takes no id or version, so no argument limits the result to one template.
    ''' </summary>
    Function GetRequestTemplatesSampleTypes() As IQueryable(Of RequestTemplateFullDTO)
    Function GetFullRelations(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?) As IQueryable(Of RequestTemplateSampleTypeFullDTO)
    Function GetHeaderRelations(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?) As IQueryable(Of RequestTemplateSampleTypeHeaderDTO)

End Interface

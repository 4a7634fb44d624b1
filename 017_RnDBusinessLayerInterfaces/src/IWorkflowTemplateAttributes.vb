' Returns attribute headers of one workflow template version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model
Public Interface IWorkflowTemplateAttributes

    'Functions
    Function GetHeaders(aWorkflowTemplateId As Decimal?, aWorkflowTemplateVersion As Decimal?) As IQueryable(Of AttributeDTO)

End Interface

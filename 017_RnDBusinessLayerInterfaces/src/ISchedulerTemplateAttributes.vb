' Returns attribute headers of one scheduler template version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model
Public Interface ISchedulerTemplateAttributes


    'Functions


    Function GetHeaders(aSchedulerTemplateId As Decimal?, aSchedulerTemplateVersion As Decimal?) As IQueryable(Of AttributeDTO)
End Interface

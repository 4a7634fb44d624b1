' Reads a scheduler template's event templates, either as a List of full event templates or as a
' query over the full link rows.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface ISchedulerTemplateEventTemplate

    'Functions
    Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of EventTemplateFullDTO)
    Function GetFullRelations(aSchedulerTemplateId As Decimal?, aSchedulerTemplateVersion As Decimal?) As IQueryable(Of SchedulerTemplateEventTemplateFullDTO)


End Interface

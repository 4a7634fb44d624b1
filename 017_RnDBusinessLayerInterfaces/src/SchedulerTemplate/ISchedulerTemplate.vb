' Declares versioned scheduler-template operations keyed by a Decimal id and version. They cover
' creating a blank template or a new version, loading one in full, fetching the editable version,
' and updating by passing the new and old DTO together.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SchedulerTemplate
    Public Interface ISchedulerTemplate
        Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As SchedulerTemplateFullDTO
        Function CreateSchedulerTemplate() As SchedulerTemplateFullDTO
        Function GetFull(aSchedulerTemplateId As Decimal, aSchedulerTemplateVersion As Decimal) As SchedulerTemplateFullDTO
        Sub UpdateSchedulerTemplate(ByVal aNewSchedulerTemplate As SchedulerTemplateFullDTO, ByVal aOldSchedulerTemplate As SchedulerTemplateFullDTO)
        Function GetEditableVersion(aId As Decimal?) As SchedulerTemplateFullDTO
    End Interface
End Namespace

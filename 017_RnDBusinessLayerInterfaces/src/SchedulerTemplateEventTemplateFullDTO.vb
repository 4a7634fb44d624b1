''' <summary>
''' Full-form scheduler/event template link DTO; it inherits every base property and adds none.
''' </summary>
Public Class SchedulerTemplateEventTemplateFullDTO
    Inherits SchedulerTemplateEventTemplateDTO
End Class

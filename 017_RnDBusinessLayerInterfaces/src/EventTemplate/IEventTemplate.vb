Imports RnD.BusinessLayer.Interfaces.Model

Namespace EventTemplate
    ''' <summary>
    ''' Event templates are keyed by Id and Version. CreateNewVersion and GetEditableVersion accept
    ''' Nothing for these keys, while GetFull requires concrete values.
    ''' </summary>
    Public Interface IEventTemplate
        ''' <summary>
        ''' Creates new draft event template
        ''' </summary>
        Function CreateEventTemplate() As EventTemplateFullDTO

        ''' <summary>
        ''' Creates new version of event template with given ID and versiona and returns its DTO
        ''' </summary>
        ''' <param name="aId">Id of event template</param>
        ''' <param name="aVersion">Version of event template</param>
        Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As EventTemplateFullDTO

        ''' <summary>
        ''' Loads not deleted, official or editable version of event template and returns its DTO
        ''' </summary>
        ''' <param name="aId">Id of event template</param>
        Function GetEditableVersion(aId As Decimal?) As EventTemplateFullDTO

        ''' <summary>
        ''' Updates existing event template
        ''' </summary>
        ''' <param name="aNewEventTemplate">New version of EventTemplate</param>
        ''' <param name="aOldEventTemplate">Old version of EventTemplate</param>
        Sub UpdateEventTemplate(aNewEventTemplate As EventTemplateFullDTO, aOldEventTemplate As EventTemplateFullDTO)

        ''' <summary>
        ''' Loads from DB full instance of event template with given id and version
        ''' </summary>
        ''' <param name="aEventTemplateId">Id of event template</param>
        ''' <param name="aEventTemplateVersion">Version of event template</param>
        Function GetFull(aEventTemplateId As Decimal, aEventTemplateVersion As Decimal) As EventTemplateFullDTO

    End Interface
End Namespace

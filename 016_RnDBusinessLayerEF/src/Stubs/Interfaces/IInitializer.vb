Namespace Stubs.Interfaces

    ''' <summary>
    ''' The keys and texts a savable business object creates its stubs from: the sample, the
    ''' template and context, and the object (request, worksheet, plate, workflow, chart,
    ''' specification, enquiry, scheduler) the new details belong to.
    ''' </summary>
    Public Interface IInitializer
        Property SampleId As Decimal
        Property ShortDescription As String
        Property Description As String
        Property ReferenceDate As DateTimeOffset?
        Property Template As Decimal?
        Property TemplateVersion As Decimal?
        Property Context As Decimal
        Property RequestId As Decimal?
        Property WorksheetId As Decimal?
        Property PlateId As Decimal?
        Property WorkflowId As Decimal?
        Property ChartId As Decimal?
        Property SpecificationId As Decimal?
        Property SpecificationVersion As Decimal?
        Property EnquiryId As Decimal?
        Property SchedulerId As Decimal
    End Interface

End Namespace

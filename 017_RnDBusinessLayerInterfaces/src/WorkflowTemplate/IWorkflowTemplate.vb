' Reads, creates and updates workflow templates that have versions; a template is found by an id
' plus a version number, and either may be Nothing.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace WorkflowTemplate
    Public Interface IWorkflowTemplate
        Function GetFull(ByVal aWorkflowTemplate As Decimal?, ByVal aWorkflowTemplateVersion As Decimal?) As WorkflowTemplateFullDTO
        Function GetHeader(aWorkflowTemplate As Decimal?, aWorkflowTemplateVersion As Decimal?) As WorkflowTemplateHeaderDTO
        ''' <summary>
        ''' Takes the new and old full DTOs, in the same pattern as the other update calls.
        ''' </summary>
        Sub UpdateWorkflowTemplate(aNewWorkflowTemplate As WorkflowTemplateFullDTO, aOldWorkflowTemplate As WorkflowTemplateFullDTO)

        ''' <summary>
        ''' Creates a new Wo intance which is then available for use.
        ''' </summary>
        ''' <returns>Returns an empty WorkflowTemplateFullDTO</returns>
        Function CreateWorkflowTemplate() As WorkflowTemplateFullDTO
        ''' <summary>
        ''' Starts from the template given by id and version and returns a full DTO.
        ''' </summary>
        Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As WorkflowTemplateFullDTO

        ''' <summary>
        ''' Takes only the id, so the implementation picks which version is returned.
        ''' </summary>
        Function GetEditableVersion(aId As Decimal?) As WorkflowTemplateFullDTO
    End Interface
End Namespace

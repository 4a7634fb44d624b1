' Queries a workflow template's info profiles for one template version: the profiles in full, or
' the link rows in header or full form. Every result is a composable IQueryable.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces

Public Interface IWorkflowTemplateInfoProfiles

    Function GetFull(
                       aWorkflowTemplateId As Decimal?,
                       aWorkflowTemplateVersion As Decimal?
                       ) As IQueryable(Of InfoProfileFullDTO)

    ''' <summary>
    ''' Header and full relations return the same link rows at two levels of detail.
    ''' </summary>
    Function GetHeaderRelations(aWorkflowTemplateId As Decimal?, aWorkflowTemplateVersion As Decimal?) As IQueryable(Of WorkflowTemplateInfoProfileHeaderDTO)
    Function GetFullRelations(aWorkflowTemplateId As Decimal?, aWorkflowTemplateVersion As Decimal?) As IQueryable(Of WorkflowTemplateInfoProfileFullDTO)


End Interface

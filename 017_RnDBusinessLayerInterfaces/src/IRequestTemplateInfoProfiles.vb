' Queries a request template's info profiles for one template version: the profiles in full, or
' the link rows in header or full form. Every result is a composable IQueryable.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces

Public Interface IRequestTemplateInfoProfiles

    Function GetFull(
                       aRequestTemplateId As Decimal?,
                       aRequestVersion As Decimal?
                       ) As IQueryable(Of InfoProfileFullDTO)

    ''' <summary>
    ''' Header and full relations return the same link rows at two levels of detail.
    ''' </summary>
    Function GetHeaderRelations(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?) As IQueryable(Of RequestTemplateInfoProfileHeaderDTO)
    Function GetFullRelations(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?) As IQueryable(Of RequestTemplateInfoProfileFullDTO)


End Interface

' Queries a worksheet type's info profiles for one type version: the profiles in full, or the link
' rows in header or full form. Every result is a composable IQueryable.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces

Public Interface IWorksheetTypeInfoProfiles

    Function GetFull(
                       aWorksheetTypeId As Decimal?,
                       aRequestVersion As Decimal?
                       ) As IQueryable(Of InfoProfileFullDTO)

    ''' <summary>
    ''' Header and full relations return the same link rows at two levels of detail.
    ''' </summary>
    Function GetHeaderRelations(aWorksheetTypeId As Decimal?, aWorksheetTypeVersion As Decimal?) As IQueryable(Of WorksheetTypeInfoProfileHeaderDTO)
    Function GetFullRelations(aWorksheetTypeId As Decimal?, aWorksheetTypeVersion As Decimal?) As IQueryable(Of WorksheetTypeInfoProfileFullDTO)


End Interface

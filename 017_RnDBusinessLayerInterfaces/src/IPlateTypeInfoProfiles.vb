' Queries the info profiles linked to a plate type, as composable IQueryable results: the profiles
' themselves in full, or the link rows in header or full form.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces

Public Interface IPlateTypeInfoProfiles

    Function GetFull(
                       aPlateTypeId As Decimal?,
                       aRequestVersion As Decimal?
                       ) As IQueryable(Of InfoProfileFullDTO)

    ''' <summary>
    ''' Returns the link rows, not the profiles; GetFullRelations returns the same links in full
    ''' form.
    ''' </summary>
    Function GetHeaderRelations(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As IQueryable(Of PlateTypeInfoProfileHeaderDTO)
    Function GetFullRelations(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As IQueryable(Of PlateTypeInfoProfileFullDTO)


End Interface

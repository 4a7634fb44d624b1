' Declares fetching the wells of one plate type version as a query; both keys are nullable.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace PlateType
    Public Interface IPlateTypeWells
        
        Function GetFullRelations(ByVal aPlateTypeId As Decimal?, ByVal aPlateTypeVersion As Decimal?) _
        As IQueryable(Of PlateTypeWellDTO)

    End Interface
End Namespace

' Returns attribute headers of one plate type version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IPlateTypeAttributes

    'Functions
    Function GetHeaders(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As IQueryable(Of AttributeDTO)
End Interface

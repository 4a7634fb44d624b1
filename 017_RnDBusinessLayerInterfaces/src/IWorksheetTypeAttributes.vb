' Returns attribute headers of one worksheet type version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model
Public Interface IWorksheetTypeAttributes

    'Functions
    Function GetHeaders(aWorksheetTypeId As Decimal?, aWorksheetTypeVersion As Decimal?) As IQueryable(Of AttributeDTO)

End Interface

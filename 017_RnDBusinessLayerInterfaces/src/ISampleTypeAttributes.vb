' Returns attribute headers of one sample type version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model
Public Interface ISampleTypeAttributes

    'Functions
    Function GetHeaders(aSampleTypeId As decimal?, aSampleTypeVersion As decimal?) As IQueryable(Of AttributeDTO)

End Interface

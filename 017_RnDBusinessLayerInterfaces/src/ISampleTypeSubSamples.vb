' Returns the sub-sample links of one sample type version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface ISampleTypeSubSamples

    'Functions
    Function GetFullRelations(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?) As IQueryable(Of SampleTypeSampleTypeFullDTO)

End Interface

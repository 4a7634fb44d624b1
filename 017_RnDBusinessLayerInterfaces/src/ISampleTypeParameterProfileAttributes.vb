' Reads attribute headers for a sample type parameter profile, taking the whole DTO as its key.
Imports RnD.BusinessLayer.Interfaces.Model
Public Interface ISampleTypeParameterProfileAttributes

    'Functions
    Function GetHeaders(aSampleTypeParameterProfile As SampleTypeParameterProfileFullDTO) As IQueryable(Of AttributeDTO)

End Interface

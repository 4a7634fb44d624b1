' Declares the sample attribute services: listing them as a query, assigning or deleting one
' attribute, and saving them from a new and an old sample state.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleAttributes

    Function GetHeaders(ByVal aSampleId As Decimal?) As IQueryable(Of AttributeDTO)


    Sub AssignAttribute(ByVal aAttributeDTO As AttributeDTO)

    Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO)

    Sub UpdateAttributes(ByVal aNewSample As SampleFullDTO, ByVal aOldSample As SampleFullDTO)

  End Interface

End Namespace

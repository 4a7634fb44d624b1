' Declares reading a sample's access rights and saving them from a new and an old sample state.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleAccessRights

    Function GetHeaders(ByVal aSampleId As Decimal?) As IEnumerable(Of AccessRightDTO)

    Sub UpdateAccessRights(ByVal aNewSample As SampleFullDTO, ByVal aOldSample As SampleFullDTO)

  End Interface

End Namespace

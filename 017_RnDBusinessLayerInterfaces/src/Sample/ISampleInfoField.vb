' Declares the sample info field services: saving one field or a batch, each as new against old,
' loading the fields of one card node, and saving only a field's documents.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleInfoField

    Sub Update(ByVal aNewInfoFieldDTO As InfoFieldDTO, ByVal aOldInfoFieldDTO As InfoFieldDTO)

    Sub UpdateInfoFields(ByVal aNewInfoFields As IEnumerable(Of InfoFieldDTO), ByVal aOldInfoFields As IEnumerable(Of InfoFieldDTO))

    Function GetLazy(ByVal aSampleId As Decimal, ByVal aInfoCard As Decimal, ByVal aInfoCardNodeNumber As Decimal, Optional ByVal aFetchValueList As Boolean = True) As IQueryable(Of InfoFieldFullDTO)

    Sub UpdateInfoFieldDocuments(ByVal aNewInfoFieldDto As InfoFieldDTO, ByVal aOldInfoFieldDto As InfoFieldDTO)

  End Interface

End Namespace

' Declares the field services for request info fields: loading the fields of one card node, and
' saving fields singly, in batches, or only their attached documents. Every save takes the edited
' DTO and the original DTO together.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Request

  Public Interface IRequestInfoField

    Sub Update(ByVal aNewInfoFieldDTO As InfoFieldDTO, ByVal aOldInfoFieldDTO As InfoFieldDTO)

    Function GetLazy(ByVal aRequestId As Decimal, ByVal aInfoCard As Decimal, ByVal aInfoCardNodeNumber As Decimal, Optional ByVal aFetchValueList As Boolean = True) As IQueryable(Of InfoFieldFullDTO)

    Sub UpdateInfoFields(ByVal aNewInfoFields As IEnumerable(Of InfoFieldDTO), ByVal aOldInfoFields As IEnumerable(Of InfoFieldDTO))

    Sub UpdateInfoFieldDocuments(ByVal aNewInfoFieldDto As InfoFieldDTO, ByVal aOldInfoFieldDto As InfoFieldDTO)

  End Interface

End Namespace

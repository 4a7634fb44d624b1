' Declares the specification services of a request: listing the specifications already assigned,
' saving changes between an old and a new request state, and assigning further objects by their
' generic keys.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces

Namespace Request

  Public Interface IRequestSpecifications

    Function GetAssignedSpecifications(ByVal aRequestId As Decimal) As IEnumerable(Of AssignedSpecificationDTO)

    Sub UpdateSpecifications(ByVal aNewRequest As Model.RequestFullDTO, ByVal aOldRequest As Model.RequestFullDTO)

    Function AssignSpecification( ByVal aId As Decimal,  ByVal aObjects As List(Of GenericDTOKeys)) As Model.AssignObjectToRequestResponseDTO

  End Interface

End Namespace

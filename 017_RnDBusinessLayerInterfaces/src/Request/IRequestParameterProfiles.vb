' Declares one lookup: the parameter profile headers of a request, as a query.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Request

  Public Interface IRequestParameterProfiles

    Function GetHeaders(ByVal aRequestId As Decimal) As IQueryable(Of ParameterProfileHeaderDTO)

  End Interface

End Namespace

' Declares reading the attributes of one parameter spec set, keyed by its grid DTO and an optional
' sequence.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SCC.Enquiry

  Public Interface IEnquiryParameterSpecSetAttributes

    Function GetFull(ByVal aParameterSpecSetKeys As ParameterSpecSetGridDTO, ByVal aSequence As Decimal?) As IQueryable(Of AttributeDTO)

  End Interface

End Namespace

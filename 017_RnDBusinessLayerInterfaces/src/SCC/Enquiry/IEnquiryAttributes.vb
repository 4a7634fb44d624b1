' Declares reading an enquiry's attributes as a query and saving them from a new and an old
' enquiry state.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SCC.Enquiry

  Public Interface IEnquiryAttributes

    Function GetHeaders(ByVal aEnquiryId As Decimal?) As IQueryable(Of AttributeDTO)

    Sub UpdateAttributes(ByVal aNewEnquiry As SCC.Model.EnquiryFullDTO, ByVal aOldEnquiry As SCC.Model.EnquiryFullDTO)

  End Interface

End Namespace

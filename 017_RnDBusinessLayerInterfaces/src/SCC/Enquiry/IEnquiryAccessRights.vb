' Declares reading the access rights of an enquiry and saving them from a new and an old enquiry
' state.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SCC.Enquiry

  Public Interface IEnquiryAccessRights

    Function GetHeaders(ByVal aEnquiryId As Decimal?) As IEnumerable(Of AccessRightDTO)

    Sub UpdateAccessRights(ByVal aNewEnquiry As SCC.Model.EnquiryFullDTO, ByVal aOldEnquiry As SCC.Model.EnquiryFullDTO)

  End Interface

End Namespace

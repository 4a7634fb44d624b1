' Declares lazy loading of the info fields in one card node of an enquiry.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SCC.Enquiry

  Public Interface IEnquiryInfoField

    Function GetLazy(ByVal aEnquiry As Decimal, ByVal aInfoCardNodeNumber As Decimal) As IQueryable(Of InfoFieldFullDTO)

  End Interface

End Namespace

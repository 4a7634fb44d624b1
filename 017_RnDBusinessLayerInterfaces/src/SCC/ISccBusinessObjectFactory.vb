' Exposes the enquiry and enquiry info-card services as read-only properties of one factory.
Imports RnD.BusinessLayer.Interfaces.SCC.Enquiry

Namespace SCC

  Public Interface ISCCBusinessObjectFactory

    ReadOnly Property Enquiry As IEnquiry

    ReadOnly Property EnquiryInfoCards As IEnquiryInfoCards

  End Interface

End Namespace

' Builds enquiry business objects on the base factory, which keeps the session passed to the
' constructor; each property creates a new object bound to that shared session.
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.SCC
Imports RnD.BusinessLayer.Interfaces.SCC.Enquiry
Imports RnD.Model.EF

Public Class SCCBusinessObjectFactory
    Inherits BusinessObjectFactory

    Implements ISCCBusinessObjectFactory

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public ReadOnly Property Enquiry As IEnquiry Implements ISCCBusinessObjectFactory.Enquiry
        Get
            ' A new instance is returned on every read, so callers should keep the reference if
            ' they need the same object.
            Return New Enquiry(mFactorySession)
        End Get
    End Property

    Public ReadOnly Property EnquiryInfoCards As IEnquiryInfoCards Implements ISCCBusinessObjectFactory.EnquiryInfoCards
        Get
            Return New EnquiryInfoCards(mFactorySession)
        End Get
    End Property

End Class

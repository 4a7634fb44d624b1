' Exposes a ServerLicenseManagerClient through a read-only property.
Imports RnD.BusinessLayer.EF.LicenseServer

Namespace Licensing
Public Interface IHasLicenseServer
    ReadOnly Property LicenseServer() As ServerLicenseManagerClient
End Interface
End Namespace

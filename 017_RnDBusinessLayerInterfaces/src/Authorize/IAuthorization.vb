' Extends the inherited user-license authorization and session-object contracts with a Boolean
' check over an application, feature and topic triple.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Authorize
    Public Interface IAuthorization
        Inherits RnD.Common.LicenseServer.IUserLicenseAuthorization, ISessionObject

        Function CheckAuthorization(aAplication As FunctionalAccessRights.APPLIC, aFeature As FunctionalAccessRights.FEATURE, aTopic As FunctionalAccessRights.TOPIC) As Boolean
    End Interface
End Namespace

using RnD.Common.Enums;

namespace RnD.Common.LicenseServer
{
    // Interface to allow checking of an License profile associated to the current logged in user
    public interface IUserLicenseAuthorization
    {
        /// <summary>
        /// Flag carried with the licence checks; its meaning comes from the implementation.
        /// </summary>
        bool InSwac { get; set; }
        string GetUserLicenseMessage(FunctionalAccessRights.APPLIC aApplication);
        /// <summary>
        /// Returns false when no licence is granted; the overload also checks one feature of the
        /// application.
        /// </summary>
        bool TryGrantUserLicense(FunctionalAccessRights.APPLIC aApplication);
        bool TryGrantUserLicense(FunctionalAccessRights.APPLIC aApplication, FunctionalAccessRights.FEATURE aFeature);
        void SendError(string aMessage);
    }
}

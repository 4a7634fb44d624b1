using RnD.Common.LicenseServer;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Per-session access to licences, licence checks and exception translation.
    /// </summary>
    public interface ISessionObject
    {
        /// <summary>
        /// Holds the cached input properties for user and function licenses
        /// </summary>
        IRnDSuiteLicenses Licenses { get; }

        /// <summary>
        /// Holds the object responsible for providing information if user feature proeprties
        /// are within the boundaries of the valid user/function latest licenses
        /// </summary>
        IUserLicenseAuthorization UserLicenseAuthorization
        {
            // Read-only; answers whether user features stay within licence limits.
            get;
        }

        /// <summary>
        /// Gets a the translated exception via WFDbBase
        /// </summary>
        string GetTranslatedException(string message);
    }
}

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// A contract for a properties holding cached data
    /// for user nad function licences
    /// </summary>
    public interface IHasLicenses
    {
        /// <summary>
        /// Holds the cached input properties for user and function licenses
        /// </summary>
        IRnDSuiteLicenses Licenses { get; }
    }
}

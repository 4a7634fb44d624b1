namespace RnD.Common.Enums
{
    /// <summary>
    /// Enumerates the types of LaunchPads.
    /// </summary>
    public enum LaunchpadType
    {
        /// <summary>
        /// Values are set explicitly, so reordering the members does not change what is stored.
        /// </summary>
        Global = 0,
        Personal = 1
    }
}

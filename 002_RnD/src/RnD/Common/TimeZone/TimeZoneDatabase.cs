namespace RnD.Common.TimeZone
{
    using System.ComponentModel;

    /// <summary>
    /// This enum defines the database to be used for working with time zones.
    /// </summary>
    /// <remarks>Introduced because Windows server 2016 and Alma7 still uses an outdated time zone database while production systems already use UTC for some locations.</remarks>
    public enum TimeZoneDatabase
    {
        /// <summary>
        /// The Description text gives each choice a readable name for configuration and display.
        /// </summary>
        [Description("Iana")]
        Iana,
        [Description("Microsoft")]
        Microsoft,
        /// <summary>
        /// The database the timed event manager (011) names for the time zone of a timed event.
        /// </summary>
        [Description("Oracle")]
        Oracle
    }
}

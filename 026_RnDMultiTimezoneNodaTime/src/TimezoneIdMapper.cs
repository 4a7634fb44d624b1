using System;
using System.Linq;
using NodaTime.TimeZones;

namespace RnD.MultiTimezone.NodaTime.TimeZoneIdMapping
{
    /// <summary>
    /// Maps IANA (TZDB) time zone ids to Windows ids through the CLDR Windows mapping that NodaTime
    /// ships.
    /// </summary>
    public class TimezoneIdMapper
    {
        private readonly TzdbDateTimeZoneSource mSource = TzdbDateTimeZoneSource.Default;

        /// <summary>
        /// Returns the Windows id of the IANA id (an alias is first resolved to its canonical id).
        /// </summary>
        /// <exception cref="IdMappingNotFoundException">When no Windows zone covers the id.</exception>
        public string MapFromIanaToWindows(string aIanaTimeZoneId)
        {
            if (string.IsNullOrEmpty(aIanaTimeZoneId))
            {
                throw new IdMappingNotFoundException("No time zone id was given.");
            }
            string lCanonical;
            if (!mSource.CanonicalIdMap.TryGetValue(aIanaTimeZoneId, out lCanonical))
            {
                lCanonical = aIanaTimeZoneId;
            }
            var lZone = mSource.WindowsMapping.MapZones.FirstOrDefault(z => z.TzdbIds.Contains(lCanonical) || z.TzdbIds.Contains(aIanaTimeZoneId));
            if (lZone == null)
            {
                throw new IdMappingNotFoundException(string.Format("The IANA time zone '{0}' has no Windows time zone.", aIanaTimeZoneId));
            }
            return lZone.WindowsId;
        }
    }

    public class IdMappingNotFoundException : Exception
    {
        public IdMappingNotFoundException(string aMessage) : base(aMessage)
        {
        }
    }
}

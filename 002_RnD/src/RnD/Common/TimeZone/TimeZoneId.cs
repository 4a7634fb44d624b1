/*
 * Identifies a time zone by its id string and the TimeZoneDatabase it comes from. EqualTo and
 * NotEqualTo compare both parts, using ordinal string equality for the id, and throw on a null
 * argument.
 */
namespace RnD.Common.TimeZone
{
    public class TimeZoneId
    {
        public string Value;
        public TimeZoneDatabase Database;

        private TimeZoneId() { }

        public TimeZoneId(string aValue, TimeZoneDatabase aType)
        {
            Value = aValue;
            Database = aType;
        }

        public bool EqualTo(TimeZoneId b)
        {
            return string.Equals(Value, b.Value) && Database == b.Database;
        }

        public bool NotEqualTo(TimeZoneId b)
        {
            return !string.Equals(Value, b.Value) || Database != b.Database;
        }
    }
}

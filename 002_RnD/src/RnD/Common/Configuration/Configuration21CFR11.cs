using System.Configuration;
using System;

namespace RnD.Common.Configuration
{
    public class Configuration21CFR11
    {
        private const string CFRKey = "21CFR11Enabled";

        /// <summary>
        /// The setting is read again on every call, and any value other than a case-insensitive
        /// "true" or "false" counts as disabled.
        /// </summary>
        public static bool IsEnabled()
        {
            // TryParse writes false into a local value whenever the key is missing or not a
            // valid boolean, so every call reflects the current setting rather than an earlier
            // result.
            bool isEnabled;
            Boolean.TryParse(ConfigurationManager.AppSettings.Get(CFRKey), out isEnabled);

            return isEnabled;
        }
    }
}

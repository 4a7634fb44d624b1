/*
 * Reads the SlashConfigurationTypes app setting as a boolean on each call. TryParse overwrites the
 * static field every time, and writes false when the key is missing or not true/false.
 */
using System.Configuration;
using System;

namespace RnD.Common.Configuration
{
    /// <summary>
    /// Summary description for ConfigurationSlashTypes.
    /// </summary>
    public class ConfigurationSlashTypes
    {
        private static bool mIsEnabled;
        private const string SlashConfigKey = "SlashConfigurationTypes";

        public static bool IsEnabled()
        {
            Boolean.TryParse(ConfigurationManager.AppSettings.Get(SlashConfigKey), out mIsEnabled);

            return mIsEnabled;
        }
    }
}

/*
 * Reads the SignalREnabled app setting on every call and returns it as a boolean, giving false
 * when the key is missing or not a boolean.
 */
using System.Configuration;
using System;

namespace RnD.Common.Configuration
{
    public class ConfigurationSignalR
    {
        private static bool mIsEnabled;
        private const string SignalRKey = "SignalREnabled";

        public static bool IsEnabled()
        {
            Boolean.TryParse(ConfigurationManager.AppSettings.Get(SignalRKey), out mIsEnabled);

            return mIsEnabled;
        }
    }
}

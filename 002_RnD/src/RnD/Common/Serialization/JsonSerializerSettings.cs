/*
 * Lazily creates and caches two shared Newtonsoft.Json settings objects built from the same
 * options; the second also carries a StreamingContext whose additional context is the string
 * "NoValidation", which serialization callbacks receive through their context parameter. Callers
 * share these instances, so changing one changes it for every later use.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using System.Runtime.Serialization;

namespace RnD.Common.Serialization
{
    /// <summary>
    /// Shares its name with the Newtonsoft.Json type, which is why that type is always written
    /// fully qualified here.
    /// </summary>
    public class JsonSerializerSettings
    {
        private static Newtonsoft.Json.JsonSerializerSettings mSerializerSettings;
        private static Newtonsoft.Json.JsonSerializerSettings mSerializerSettingsWithoutValidation;

        public static Newtonsoft.Json.JsonSerializerSettings Settings
        {
            get
            {
                if (mSerializerSettings == null)
                    mSerializerSettings = GetDefaultSerializationSettingsInstance();

                return mSerializerSettings;
            }
        }

        public static Newtonsoft.Json.JsonSerializerSettings SettingsWithoutValidation
        {
            get
            {
                if (mSerializerSettingsWithoutValidation == null)
                {
                    mSerializerSettingsWithoutValidation = GetDefaultSerializationSettingsInstance();
                    mSerializerSettingsWithoutValidation.Context = new StreamingContext(StreamingContextStates.Other, "NoValidation");
                }

                return mSerializerSettingsWithoutValidation;
            }
        }

        private static Newtonsoft.Json.JsonSerializerSettings GetDefaultSerializationSettingsInstance()
        {
            // Reference loops are skipped instead of throwing, nulls and default values are
            // written, dates are read as DateTimeOffset and written in ISO format keeping their
            // kind, floating-point numbers are read as decimal, and enums are written as names.
            return new Newtonsoft.Json.JsonSerializerSettings()
            {
                ReferenceLoopHandling = ReferenceLoopHandling.Ignore,
                DefaultValueHandling = DefaultValueHandling.Include,
                NullValueHandling = NullValueHandling.Include,
                DateParseHandling = DateParseHandling.DateTimeOffset,
                DateFormatHandling = DateFormatHandling.IsoDateFormat,
                DateTimeZoneHandling = DateTimeZoneHandling.RoundtripKind,
                FloatParseHandling = FloatParseHandling.Decimal,
                PreserveReferencesHandling = PreserveReferencesHandling.None,
                Converters =
                { 
                    new StringEnumConverter() 
                }
            };
        }
    }
}

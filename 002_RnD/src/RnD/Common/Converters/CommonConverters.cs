/*
 * Holds small conversion helpers for decimals and two JSON.NET converters. DecimalConverter maps
 * between nullable and plain decimals, with zero standing for null. CustomDoubleConverter reads
 * doubles and refuses to write them. StringToDecimalConverter writes any value as a JSON string
 * and reads a string back as a decimal.
 */
namespace RnD.Common.Converters
{
    using System;

    using Newtonsoft.Json;
    using Newtonsoft.Json.Serialization;
    using Newtonsoft.Json.Linq;

    using RnD.Common.Exceptions;
    using System.Runtime.CompilerServices;

    public class DecimalConverter
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static decimal ToNotNullable(decimal? value)
        {
            return value.GetValueOrDefault();
        }

        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static decimal? ToNullable(decimal value)
        {
            // Zero becomes null here and null becomes zero in ToNotNullable, so ToNullable(0) is
            // null and ToNotNullable(null) is 0.
            return value != decimal.Zero ? value : null;
        }
    }

    public class CustomDoubleConverter : JsonConverter
    {
        protected double Create(Type objectType, JObject jObject)
        {
            return 1.2;
        }

        public override bool CanConvert(Type objectType)
        {
            return typeof(double).IsAssignableFrom(objectType);
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            // Serializing through this converter throws, so it serves reading only.
            throw new NotSupportedException();
        }

        public override object ReadJson(
            JsonReader reader,
            Type objectType,
            object existingValue,
            JsonSerializer serializer)
        {
            if (reader.TokenType == JsonToken.Null)
            {
                return null;
            }

            // Plain tokens such as 3.5 or "3.5" are converted with the invariant culture, so a dot
            // is always the decimal separator.
            if (reader.TokenType != JsonToken.StartObject)
            {
                return Convert.ToDouble(reader.Value, System.Globalization.CultureInfo.InvariantCulture);
            }

            // Load JObject from stream
            JObject lJObject = JObject.Load(reader);

            // Create target object based on JObject
            double lTarget = Create(objectType, lJObject);

            // JSON.NET deserialize bug - following lines will set proper number format!
            JsonReader lNestedReader = lJObject.CreateReader();

            // IMHO whole 'Populate' method is bad implemented and cannot work as professional json handling library should do!
            // We cannot handle 'ref' keyword properly and 'Populate' method does not handle cloning object properly for 'references'

            lNestedReader.Culture = reader.Culture;
            // The nested reader copies the outer reader's culture and parse settings, so the
            // object's values are parsed the same way as the outer stream.
            lNestedReader.DateParseHandling = reader.DateParseHandling;
            lNestedReader.DateTimeZoneHandling = reader.DateTimeZoneHandling;
            lNestedReader.FloatParseHandling = reader.FloatParseHandling;

            serializer.Populate(lNestedReader, lTarget);

            return lTarget;
        }
    }

    public class StringToDecimalConverter : JsonConverter
    {
        public override bool CanConvert(Type objectType)
        {
            // Accepts every type, so the converter applies to whatever it is attached to or
            // registered for.
            return true;
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            // Convert.ToString maps null to an empty string, so null and whitespace-only values
            // are written as "" and anything else as its ToString text.
            var text = string.IsNullOrWhiteSpace(Convert.ToString(value))
                        ? string.Empty
                        : value.ToString();

            writer.WriteValue(text);
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            string s = serializer.Deserialize<string>(reader);

            // A JSON null cannot become a decimal, so it raises an exception naming the reader's
            // path.
            if (s == null)
            {
                throw new Exception("Could not deserialize to a not nullable type, " + reader.Path + ".");
            }

            // Convert.ToDecimal follows the current culture's separators, and an empty string
            // throws.
            return Convert.ToDecimal(s);
        }

        public decimal ConvertToDecimal(string aValue, decimal aDefaultValue)
        {
            decimal lResult = aDefaultValue;
            // TryParse sets lResult to 0 on failure, so the default has to be reassigned; ("abc",
            // 5) returns 5 and ("2.5", 5) returns 2.5 under a dot-decimal culture.
            if (!decimal.TryParse(aValue, out lResult))
            {
                lResult = aDefaultValue;
            }

            return lResult;
        }
    }
}

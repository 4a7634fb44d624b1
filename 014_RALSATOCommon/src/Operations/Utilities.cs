/*
 * Converts incoming property strings into typed values, parsing numbers with invariant culture and
 * mapping unparseable, empty or "null" input to null or to a NullableBool.
 */
using RnD.Common.Enums;
using System;
using System.Globalization;

namespace RALSATO.Common.Operations
{
    public class Utilities
    {
        public decimal? getDecimalValue(string newPropertyValue)
        {
            decimal decimalValue;
            // NumberStyles.Number allows a sign, thousands separators and a decimal point but no
            // exponent; e.g. "1,234.5" gives 1234.5, while "1e3" or a null string gives null.
            if (decimal.TryParse(newPropertyValue, NumberStyles.Number, CultureInfo.InvariantCulture, out decimalValue))
            {
                return decimalValue;
            }
            return null;
        }

        public double? getDoubleValue(string newPropertyValue)
        {
            double doubleValue;
            // Same rules as getDecimalValue, so "1e3" fails here too because exponents are not
            // allowed.
            if (double.TryParse(newPropertyValue, NumberStyles.Number, CultureInfo.InvariantCulture, out doubleValue))
            {
                return doubleValue;
            }
            return null;
        }

        public string getStringValue(string newPropertyValue)
        {
            // Treats the text "null" in any letter case as absent, so "NULL" also returns null;
            // ToLower uses the current culture.
            if (String.IsNullOrEmpty(newPropertyValue) || newPropertyValue.ToLower() == "null")
            {
                return null;
            }
            return newPropertyValue;
        }

        /// <summary>
        /// Goes through getDecimalValue, so "1" and "1.0" give True, unparseable text or null gives
        /// Null, and any other number, such as "0" or "2", gives False.
        /// </summary>
        public NullableBool ToNullableBoolFromDecimal(string value)
        {
            var decimalValue = getDecimalValue(value);
            if (decimalValue == 1)
            {
                return NullableBool.True;
            } else if (decimalValue == null)
            {
                return NullableBool.Null;
            }

            return NullableBool.False;
        }

        public NullableBool ToNullableBoolFromString(string value)
        {
            // Only the exact, case-sensitive "B" maps to True and every other string to False; a
            // null value throws NullReferenceException because Equals is called on it.
            if (value.Equals("B"))
            {
                return NullableBool.True;
            }
            else
            {
                return NullableBool.False;
            }
        }
    }
}

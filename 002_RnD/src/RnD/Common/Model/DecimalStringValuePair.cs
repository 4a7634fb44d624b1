/*
 * Pairs a text value with an optional decimal and an IsDecimal flag.
 */
namespace RnD.Common.Model
{
    using System;

    public class DecimalStringValuePair
    {
        public string StringValue;
        public Decimal? DecimalValue;
        public bool IsDecimal;
    }
}

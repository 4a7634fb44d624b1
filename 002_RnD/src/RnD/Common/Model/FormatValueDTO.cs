/*
 * BaseDTO carrying a text or decimal value plus a format string.
 */
namespace RnD.Common.Model
{
    using RnD.Common.Interfaces;

    public class FormatValueDTO : BaseDTO
    {
        public string StringValue;

        public decimal? DecimalValue;

        public string Format;
    }
}

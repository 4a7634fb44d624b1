/*
 * BaseDTO holding a formatted value in text and decimal form, the raw decimal, and a validity flag
 * with its message.
 */
namespace RnD.Common.Model
{
    using RnD.Common.Interfaces;

    public class FormattedValueDTO : BaseDTO
    {
        public string StringValue;

        public decimal? DecimalValue;

        public decimal? RawValue;

        public bool IsValid;

        public string ValidationMessage;
    }
}

/*
 * Validates a value by passing it only when it is non-null and, cast to decimal, at least the
 * configured minimum. On failure it sets ErrorMessage to a text naming the property and the
 * minimum.
 */
using System.ComponentModel.DataAnnotations;

namespace LorriVio.RALSATO.Common.ValidationAttributes
{
    public class MinValueAttribute : ValidationAttribute
    {
        readonly int _minValue;
        readonly string _propertyName;
    
        public int MinValue { get { return _minValue; } }
    
        public MinValueAttribute(string propertyName, int minValue) : base()
        {
            _propertyName = propertyName;
            _minValue = minValue;
        }

        public override bool IsValid(object value)
        {
            bool retVal = false;
            if (value != null)
            {
                // The cast unboxes, so the boxed value must be a decimal.
                retVal = (decimal)value >= _minValue;
            }
            if (!retVal)
            {
                // For example, propertyName "Quantity" with minValue 1 gives "Quantity must
                // contain a value greater than or equal to 1", and a null value gets the same
                // message.
                ErrorMessage = string.Format("{0} {1} {2}", _propertyName, "must contain a value greater than or equal to", _minValue);
            }
            return retVal;
        }
    }
}

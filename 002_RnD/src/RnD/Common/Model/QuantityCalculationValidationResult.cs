/*
 * Quantity calculation validation outcome: an optional info field node number, an integer error
 * code and a message.
 */
namespace RnD.Common.Model
{
    public class QuantityCalculationValidationResult
    {
        public decimal? InfoFieldNodeNumber;
        public int ErrorCode;
        public string ErrorMessage;
        public QuantityCalculationValidationResult()
        {
        }
    }
}

/*
 * Returns a price's optional PC value together with its price type.
 */
using RnD.Common.Enums;

namespace RALSATO.Common.Models
{
    public class PriceResponse
    {
        public decimal? PC { get; set; }
        public decimal PRICE_TYPE { get; set; }
    }
}

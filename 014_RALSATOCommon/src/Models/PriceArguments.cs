/*
 * A price to create: the inherited price, discount and validity window plus price type, object
 * type and short description, relative discount, context with five keys, and the quantity-price
 * details.
 */
using System.ComponentModel.DataAnnotations;
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class PriceArguments : PriceBaseArguments
    {
        public decimal? PRICE_TYPE { get; set; }
        public string OBJECT_TYPE { get; set; }
        /// <summary>
        /// The optional strings default to empty rather than null.
        /// </summary>
        public string OBJECT_SHORT_DESCRIPTION { get; set; } = string.Empty;
        public decimal? DISCOUNT_RELATIVE { get; set; }
        public decimal? CONTEXT { get; set; }
        public string CONTEXT_KEY1 { get; set; } = string.Empty;
        public string CONTEXT_KEY2 { get; set; } = string.Empty;
        public string CONTEXT_KEY3 { get; set; } = string.Empty;
        public string CONTEXT_KEY4 { get; set; } = string.Empty;
        public string CONTEXT_KEY5 { get; set; } = string.Empty;

        /// <summary>
        /// Starts as an empty list, so an omitted detail set enumerates as nothing instead of
        /// failing.
        /// </summary>
        public IEnumerable<PriceDetailArgument> PriceDetails { get; set; } = new List<PriceDetailArgument>();
    }
}

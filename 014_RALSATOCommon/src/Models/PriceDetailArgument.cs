/*
 * A price detail: the inherited SEQ plus an optional quantity and price.
 */
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class PriceDetailArgument : PriceDetailIdetifierArgument
    {
        public decimal? QUANTITY { get; set; }
        public decimal? PRICE { get; set; }
    }
}

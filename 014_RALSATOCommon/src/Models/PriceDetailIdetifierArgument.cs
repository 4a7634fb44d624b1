/*
 * Identifies a price detail by its SEQ number alone.
 */
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class PriceDetailIdetifierArgument
    {
        public decimal SEQ { get; set; }
    }
}

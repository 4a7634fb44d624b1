/*
 * Holds the optional price, discount and effective-from and effective-till offsets shared by the
 * create and update price arguments.
 */
using RnD.Model;
using System;

namespace RALSATO.Common.Models
{
    public class PriceBaseArguments
    {
        public decimal? PRICE { get; set; }
        public decimal? DISCOUNT { get; set; }
        public DateTimeOffset? EFFECTIVE_FROM { get; set; }
        public DateTimeOffset? EFFECTIVE_TILL { get; set; }
    }
}

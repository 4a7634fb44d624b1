/*
 * Shared component settings: an optional quantity with its format string, a non-nullable
 * IDENTIFIER, and optional group, function, show-percent and relative child quantity values.
 */
namespace RALSATO.Common.Models
{
    public class ComponentProperties
    {
        public decimal? QUANTITY { get; set; }
        public string FORMAT { get; set; }
        public decimal IDENTIFIER { get; set; }
        public decimal? GROUP_ID { get; set; }
        public decimal? FUNCTION_ID { get; set; }
        public decimal? SHOWPERCENT { get; set; }
        public decimal? RELATIVE_CHILD_QUANTITIES { get; set; }
    }
}

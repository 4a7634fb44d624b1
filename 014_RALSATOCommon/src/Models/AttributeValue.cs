/*
 * Pairs an attribute's AUSEQ number with its new value as a string.
 */
namespace RALSATO.Common.Models
{
    public class AttributeValue
    {
        public decimal AUSEQ { get; set; }
        public string VALUE { get; set; }
    }
}

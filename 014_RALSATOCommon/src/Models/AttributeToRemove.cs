/*
 * Identifies one attribute to remove by its AUSEQ number alone.
 */
namespace RALSATO.Common.Models
{
    public class AttributeToRemove
    {
        public decimal AUSEQ { get; set; }
    }
}

/*
 * Identifies a BOM item by ITEM_NUMBER; the add and update item arguments inherit it.
 */
namespace RALSATO.Common.Models
{
    public class BomItemIdentifier
    {
        public decimal ITEM_NUMBER { get; set; }
    }
}

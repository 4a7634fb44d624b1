/*
 * Describes a BOM header: its LO, usage, alternative, base quantity, optional conversion and
 * min/max quantities, units, description and calc flag, plus its list of items.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class BomArguments
    {
        /// <summary>
        /// Starts BOM_ITEMS as an empty list so items can be added without a null check.
        /// </summary>
        public BomArguments()
        {
            BOM_ITEMS = new List<BomItemArguments>();
        }

        public decimal LO { get; set; }
        public decimal BOM_USAGE { get; set; }
        public decimal ALTERNATIVE { get; set; }
        public decimal BASE_QUANTITY { get; set; }
        public decimal? CONV_FACTOR { get; set; }
        public decimal? MIN_QTY { get; set; }
        public decimal? MAX_QTY { get; set; }
        public string UOM { get; set; }
        public string TO_UNIT { get; set; }
        public string DESCRIPTION { get; set; }
        public string CALC_FLAG { get; set; }
        public List<BomItemArguments> BOM_ITEMS { get; set; }
    }
}

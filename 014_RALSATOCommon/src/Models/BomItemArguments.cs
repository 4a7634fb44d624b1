/*
 * One BOM item, keyed by the inherited ITEM_NUMBER, naming its component SP and version, unit,
 * quantity, optional conversion and min/max quantities, calc flag and attributes.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class BomItemArguments : BomItemIdentifier
    {
        public decimal COMPONENT_SP { get; set; }
        public decimal COMPONENT_VERSION { get; set; }
        public string UOM { get; set; }
        public decimal? QUANTITY { get; set; }
        public string TO_UNIT { get; set; }
        public decimal? CONV_FACTOR { get; set; }
        public decimal? MIN_QTY { get; set; }
        public decimal? MAX_QTY { get; set; }
        public string CALC_FLAG { get; set; }
        /// <summary>
        /// Not initialized, so it is null unless the caller supplies attributes.
        /// </summary>
        public List<AttributeValue> Attributes { get; set; }
    }
}

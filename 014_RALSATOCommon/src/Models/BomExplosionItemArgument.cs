/*
 * Describes one component row of an exploded BOM, adding component identity, quantities, scrap
 * values, categories and flags to the BomExplosionInput key fields. Several quantities appear both
 * as nullable decimals and as preformatted strings. CONVERSION_QUANTITY is not stored: it is
 * recomputed on every read from CONV_FACTOR and QUANTITY.
 */
using RnD.Common.Enums;

namespace RALSATO.Common.Models
{
    public class BomExplosionItemArgument : BomExplosionInput
    {
        public string MATERIAL_VALUE { get; set; }
        public decimal COMPONENT_SP { get; set; }
        public decimal COMPONENT_VERSION { get; set; }
        public string COMPONENT_MATERIAL_VALUE { get; set; }
        public string COMPONENT_DESCRIPTION { get; set; }
        public string COMPONENT_LOCATION_SHORT_DESC { get; set; }
        public decimal? QUANTITY { get; set; }
        public string STRING_CONVERSION_QUANTITY { get; set; }
        public string STRING_MINIMUM_QUANTITY { get; set; }
        public string STRING_MAXIMUM_QUANTITY { get; set; }
        public string TO_UNIT { get; set; }
        public decimal? CONV_FACTOR { get; set; }
        public decimal? MIN_QTY { get; set; }
        public decimal? MAX_QTY { get; set; }
        public decimal YIELD { get; set; }
        public decimal COMPONENT_UNIQUE_ID { get; set; }
        public string FORMAT { get; set; }
        public bool ENABLE_UNIT_EDITING { get; set; }
        public decimal? ASSEMBLY_SCRAP { get; set; }
        public decimal? COMPONENT_SCRAP { get; set; }
        public decimal? LEAD_TIME_OFFSET { get; set; }
        public string ISSUE_LOCATION { get; set; }
        public string ITEM_CATEGORY { get; set; }
        public string BOM_ITEM_TYPE { get; set; }
        public decimal? OPERATIONAL_STEP { get; set; }
        public string CODE { get; set; }
        public string ALTERNATIVE_GROUP { get; set; }
        public decimal ALTERNATIVE_PRIORITY { get; set; }
        public bool RELEVANCY_TO_COSTING { get; set; }
        public bool BULK_MATERIAL { get; set; }
        public bool FIXED_QUANTITY { get; set; }
        public NullableBool MAKE_UP { get; set; }
        public decimal COMPONENT_SP_STYPE { get; set; }
        public string STRING_CONVERSION_FACTOR { get; set; }
        public decimal? CONVERSION_QUANTITY
        {
            get
            {
                // Lifted decimal multiplication would already give null here; e.g. CONV_FACTOR 2.5
                // and QUANTITY 4 return 10, while either one null returns null.
                if (CONV_FACTOR == null || QUANTITY == null)
                    return null;

                return CONV_FACTOR * QUANTITY;
            }
            // Assigned values are dropped, so the property always reports the product computed
            // above.
            set { }
        }
        /// <summary>
        /// Starts as NullableBool.False, so an item built without setting the flag reads as false.
        /// </summary>
        public NullableBool CALCULATION_FLAG { get; set; } = NullableBool.False;
    }
}

/*
 * Plant-level material settings: issue unit, assembly and component scrap, lead-time offset,
 * costing and bulk indicators, item category, issue location, discontinuation indicator and date,
 * operational step, scrap sync and actual and planned status.
 */
using System;

namespace RALSATO.Common.Models
{
    public class MaterialPlant
    {
        public string SHORT_DESC { get; set; }
        public string ISSUE_UOM { get; set; }
        public decimal? ASSEMBLY_SCRAP { get; set; }
        public decimal? COMPONENT_SCRAP { get; set; }
        public decimal? LEAD_TIME_OFFSET { get; set; }
        /// <summary>
        /// Costing relevance, bulk material and scrap sync are held as strings, not booleans.
        /// </summary>
        public string RELEVENCY_TO_COSTING { get; set; }
        public string BULK_MATERIAL { get; set; }
        public string ITEM_CATEGORY { get; set; }
        public string ISSUE_LOCATION { get; set; }
        public string DISCONTINUATION_INDICATOR { get; set; }
        public DateTimeOffset? DISCONTINUATION_DATE { get; set; }
        public decimal? OPERATIONAL_STEP { get; set; }
        public string COMPONENT_SCRAP_SYNC { get; set; }
        public string ACTUAL_STATUS { get; set; }
        public string PLANNED_STATUS { get; set; }
    }
}

/*
 * Gives the specification version, location short description, BOM usage, alternative and
 * explosion date used to initialize FWB; none of its numeric or date fields are nullable.
 */
using System;

namespace RALSATO.Common.Models
{
    public class FWBInitializationArgument
    {
        public decimal SP { get; set; }
        public decimal SP_VERSION { get; set; }
        public string LOCATION_SHORT_DESCRIPTION { get; set; }
        public decimal BOM_USAGE { get; set; }
        public decimal ALTERNATIVE { get; set; }
        public DateTime EXPLOSION_DATE { get; set; }
    }
}

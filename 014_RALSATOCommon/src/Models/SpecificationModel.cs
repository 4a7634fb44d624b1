/*
 * SpecificationResponse returns SP, SP_VERSION and SP_VALUE. UpdateSpArguments carries only
 * DESCRIPTION, tagged Description.
 */
using RALSATO.Common.Attributes;

namespace RALSATO.Common.Models
{
    public class SpecificationResponse
    {
        public decimal SP { get; set; }
        public decimal SP_VERSION { get; set; }
        public string SP_VALUE { get; set; }
    }

    public class UpdateSpArguments
    {
        [CustomizationProperty(Name = "Description")]
        public string DESCRIPTION { get; set; }
    }
}

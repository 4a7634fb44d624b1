/*
 * Holds the same two fields as UpdateIcArguments, but here the CustomizationProperty names are the
 * upper-case property names themselves.
 */
using RALSATO.Common.Attributes;

namespace RALSATO.Models
{
    public class UpdateSpIcArguments
    {
        [CustomizationProperty(Name = "DESCRIPTION")]
        public string DESCRIPTION { get; set; }
        [CustomizationProperty(Name = "DSP_TITLE")]
        public string DSP_TITLE { get; set; }
    }
}

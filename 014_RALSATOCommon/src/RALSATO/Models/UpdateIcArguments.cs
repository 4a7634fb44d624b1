/*
 * Carries a description and a display title, each tagged with the CustomizationProperty name
 * Description or DisplayTitle.
 */
using RALSATO.Common.Attributes;

namespace RALSATO.Models
{
    public class UpdateIcArguments
    {
        [CustomizationProperty(Name = "Description")]
        public string DESCRIPTION { get; set; }
        [CustomizationProperty(Name = "DisplayTitle")]
        public string DSP_TITLE { get; set; }
    }

}

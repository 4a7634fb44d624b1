/*
 * Holds an info field value both as text and as a double, each with its own CustomizationProperty
 * name; the double reads 0 when unset.
 */
using RALSATO.Common.Attributes;

namespace RALSATO.Common.Models
{
    public class UpdateIiArguments
    {
        [CustomizationProperty(Name = "InfoFieldValue")]
        public string IIVALUE { get; set; }

        [CustomizationProperty(Name = "InfoFieldValueF")]
        public double IIVALUEF { get; set; }
    }
}

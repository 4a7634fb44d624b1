/*
 * Material data: value, description, base conversion factor and base to-unit carry
 * CustomizationProperty names, while base unit, base quantity and the optional active flag do not.
 * Nullable fields may be left unset.
 */
using RALSATO.Common.Attributes;

namespace RALSATO.Common.Models
{
    public class MaterialArguments
    {
        [CustomizationProperty(Name = "MaterialValue")]
        public string MA_VAL { get; set; }
        [CustomizationProperty(Name = "Description")]
        public string DESCRIPTION { get; set; }
        [CustomizationProperty(Name = "BaseConvFactor")]
        public decimal? BASE_CONV_FACTOR { get; set; }
        [CustomizationProperty(Name = "BaseToUnit")]
        public string BASE_TO_UNIT { get; set; }
        public string BASE_UOM { get; set; }
        public decimal? BASE_QUANTITY { get; set; }
        public bool? ACTIVE { get; set; }
    }
}

/*
 * Request and response shapes for materials. ExternalMaterialArguments carries the fields for a
 * new material plus nested plant and translation lists, and the two response types return the
 * material's MA key and MA_VALUE. CustomizationProperty gives each upper-case property a second
 * name, and MaxLength sets string length limits for data-annotation validation.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using RALSATO.Common.Attributes;

namespace RALSATO.Common.Models
{
    public class ExternalMaterialArguments
    {
        /// <summary>
        /// MaxLength(20) makes validation fail for a 21-character code; it does not truncate the
        /// value.
        /// </summary>
        [CustomizationProperty(Name = "MaterialValue")]
        [MaxLength(20)]
        public string NEW_ERP_CODE { get; set; }

        [CustomizationProperty(Name = "Description")]
        [MaxLength(80)]
        public string DESCRIPTION { get; set; }

        [CustomizationProperty(Name = "MaterialSource")]
        [MaxLength(3)]
        public string MA_SOURCE { get; set; }

        [CustomizationProperty(Name = "BaseUom")]
        [MaxLength(20)]
        public string UNIT_OF_MEASURE { get; set; }

        /// <summary>
        /// PLANTS and TRANSLATIONS have no initializer, so they stay null unless the caller
        /// supplies them.
        /// </summary>
        public List<MaterialPlant> PLANTS { get; set; }

        public List<MaterialTranslationArguments> TRANSLATIONS { get; set; }
    }

    public class MaterialTranslationArguments
    {
        /// <summary>
        /// LANGUAGE_ID is a non-nullable decimal, so an omitted value reads as 0.
        /// </summary>
        [CustomizationProperty(Name = "LanguageId")]
        public decimal LANGUAGE_ID { get; set; }

        [CustomizationProperty(Name = "LocalizedProperties")]
        public List<TranslationPropertiesArguments> LOCALIZABLE_PROPERTIES { get; set; }
    }

    public class TranslationPropertiesArguments
    {
        public string DESCRIPTION { get; set; }
    }

    public class MaterialResponse
    {
        public decimal? MA { get; set; }
        public string MA_VALUE { get; set; }
    }

    public class ExternalMaterialResponse
    {
        public decimal? MA { get; set; }
        public string MA_VALUE { get; set; }
        public string DESCRIPTION { get; set; }
        public string BASE_UOM { get; set; }
        public string MA_SOURCE { get; set; }
    }
}

/*
 * Input for creating a specification: value, description and frame short description are required,
 * and type and life cycle carry a minimum of 1. Each property also carries a CustomizationProperty
 * name that differs from the upper-case field name, such as SpecificationValue for SP_VALUE.
 */
using LorriVio.RALSATO.Common.ValidationAttributes;
using RALSATO.Common.Attributes;
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class CreateSpecificationArguments
    {
        [Required, CustomizationProperty(Name = "SpecificationValue")]
        public string SP_VALUE { get; set; }

        [Required, CustomizationProperty(Name = "Description")]
        public string DESCRIPTION { get; set; }

        [Required, CustomizationProperty(Name = "FrameShortDescription")]
        public string FR_VALUE { get; set; }

        /// <summary>
        /// A non-nullable decimal without Required, so an omitted value arrives as 0 and only the
        /// minimum check stands between it and use.
        /// </summary>
        [MinValue(nameof(STYPE), 1), CustomizationProperty(Name = "SpType")]
        public decimal STYPE { get; set; }

        [MinValue(nameof(LC), 1), CustomizationProperty(Name = "LifeCycle")]
        public decimal? LC { get; set; }

        /// <summary>
        /// No validation at all; an omitted value reads as 0.
        /// </summary>
        [CustomizationProperty(Name = "Context")]
        public decimal CONTEXT { get; set; }

        [CustomizationProperty(Name = "ContextKey1")]
        public string CONTEXT_KEY1 { get; set; }

        [CustomizationProperty(Name = "ContextKey2")]
        public string CONTEXT_KEY2 { get; set; }

        [CustomizationProperty(Name = "ContextKey3")]
        public string CONTEXT_KEY3 { get; set; }

        [CustomizationProperty(Name = "ContextKey4")]
        public string CONTEXT_KEY4 { get; set; }

        [CustomizationProperty(Name = "ContextKey5")]
        public string CONTEXT_KEY5 { get; set; }
    }
}

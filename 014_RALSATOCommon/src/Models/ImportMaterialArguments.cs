/*
 * Adds the old material value, at most 20 characters, to the fields inherited from
 * ExternalMaterialArguments.
 */
using RALSATO.Common.Attributes;
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class ImportMaterialArguments : ExternalMaterialArguments
    {
        [CustomizationProperty(Name = "MaterialValue"), MaxLength(20)]
        public string OLD_MA_VALUE { get; set; }
    }
}

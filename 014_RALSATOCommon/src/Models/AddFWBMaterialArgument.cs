/*
 * Extends the description, unit and quantity inherited from FWBMaterialProperties with a material
 * value, BOM usage, alternative, location and a parent id.
 */
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class AddFWBMaterialArgument : FWBMaterialProperties
    {
        public string MA_VALUE { get; set; }
        public decimal? BomUsage { get; set; }
        public decimal? Alternative { get; set; }
        public string LocationShortDesc { get; set; }
        /// <summary>
        /// Non-nullable, so it reads 0 when the caller leaves it out.
        /// </summary>
        public decimal ParentUniqueId { get; set; }
    }
}

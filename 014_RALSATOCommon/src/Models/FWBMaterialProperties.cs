/*
 * Description, unit and optional quantity of an FWB material, inherited by the add argument.
 */
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class FWBMaterialProperties
    {
        public string Description { get; set; }
        public string Unit { get; set; }
        public decimal? Quantity { get; set; }
    }
}

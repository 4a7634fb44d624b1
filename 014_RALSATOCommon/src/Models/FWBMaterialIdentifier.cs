/*
 * Identifies an FWB material by UNIQUE_ID; the update argument inherits it.
 */
namespace RALSATO.Common.Models
{
    public class FWBMaterialIdentifier
    {
        public decimal UNIQUE_ID { get; set; }
    }
}

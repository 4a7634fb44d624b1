/*
 * Names the BOM to explode by SP and SP_VERSION, with optional alternative, location, BOM usage,
 * item number and unit; the explosion argument classes inherit it.
 */
namespace RALSATO.Common.Models
{
    public class BomExplosionInput
    {
        public decimal SP { get; set; }
        public decimal SP_VERSION { get; set; }
        public decimal? Alternative { get; set; }
        public decimal? Location { get; set; }
        public decimal? BomUsage { get; set; }
        public decimal? ItemNumber { get; set; }
        public string Unit { get; set; }
    }
}

/*
 * Specification bounds as nullable doubles: limits, spec range, deviations and target. The
 * relative deviations are kept as text.
 */
namespace RnD.Common.Interfaces
{
    public interface ISpecValues
    {
        double? LowLimit { get; set; }
        double? HighLimit { get; set; }
        double? LowSpec { get; set; }
        double? HighSpec { get; set; }
        double? LowDev { get; set; }
        double? HighDev { get; set; }
        double? Target { get; set; }
        string RelativeLowDeviation { get; set; }
        string RelativeHighDeviation { get; set; }
        /// <summary>
        /// These four non-nullable numbers tie the values to a specification version and to one
        /// InfoCard and InfoField.
        /// </summary>
        decimal SpecificationId { get; set; }
        decimal SpecificationVersion { get; set; }
        decimal InfoCard { get; set; }
        decimal InfoField { get; set; }
    }
}

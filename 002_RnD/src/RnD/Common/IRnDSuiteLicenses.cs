/*
 * Contract for a product license record: an owner, one bool flag per licensed module plus a
 * disclaimer flag, and integer user and client counts per module.
 */
namespace RnD.Common
{
  public interface IRnDSuiteLicenses
  {
    string Owner { get; set; }
    /// <summary>
    /// The license attributes look up these bool properties by name through reflection on the
    /// runtime type, so renaming one without changing the matching attribute string breaks that
    /// check.
    /// </summary>
    bool RnDSuiteFoundation { get; set; }
    bool RnDSuiteSpecificationManagement { get; set; }
    bool RnDSuiteQualityManagement { get; set; }
    bool RnDSuiteReporting { get; set; }
    bool RnDSuiteQualityTask { get; set; }
    bool RnDSuiteScc { get; set; }
    bool RnDSuiteGMP { get; set; }
    bool RnDSuiteGSM { get; set; }
    bool RnDSuiteCharts { get; set; }
    bool RnDSuiteEqMgt { get; set; }
    bool DisclaimerNeeded { get; set; }
    int QualityMgtConcurrentClient { get; set; }
    int QualityMgtNamedUser { get; set; }
    int SpecificationMgtConcurrentClient { get; set; }
    int SpecificationMgtNamedUser { get; set; }
    int SpecificationMgtConcurrentConsumer { get; set; }
    int SpecificationMgtNamedConsumer { get; set; }
    int FormulaMgtConcurrentClient { get; set; }
    int FormulaMgtNamedUser { get; set; }
    int QualityTaskConcurrentClient { get; set; }
    int ReportingConcurrentClient { get; set; }
    int ExternalNamedUser { get; set; }
  }
}

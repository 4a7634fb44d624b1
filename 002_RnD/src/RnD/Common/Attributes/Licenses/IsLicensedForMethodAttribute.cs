using System;
using RnD.Common.Attributes.Licenses;

namespace RnD.AopAttributes.Licenses
{
  /// <summary>
  /// Requires the RnDSuiteReporting licence for a method that hands out report definitions; the
  /// message key is translated when raised from a session.
  /// </summary>
  [Serializable]
  public class IsLicensedForMethodAttribute : BaseLicenseAttribute
  {
    private const String EX_MSG = @"NOReportingLicense";
    public IsLicensedForMethodAttribute()
    {
      ExceptionMessage = EX_MSG;
      License.Add(@"RnDSuiteReporting");
    }
  }
}

using System;

namespace RnD.Common.Attributes.Licenses
{
  /// <summary>
  /// Runs the marked method only with the GMP licence (the audit trail features); without it the
  /// call is skipped and returns its type's default, no exception is raised.
  /// </summary>
  [Serializable]
  public class LicenseAttribute : BaseLicenseAttribute
  {
    public LicenseAttribute()
    {
      ExceptionMessage = @"NOGMPLicense";
      License.Add(@"RnDSuiteGMP");
      ThrowException = false;
    }
  }
}

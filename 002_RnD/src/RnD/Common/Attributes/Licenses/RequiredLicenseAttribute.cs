using System;

namespace RnD.Common.Attributes.Licenses
{
  /// <summary>
  /// The product modules a method can require by name (RequiredLicenseAttribute).
  /// </summary>
  public enum SystemLicense
  {
    /// <summary>Method definitions, part of quality management (RnDSuiteQualityManagement).</summary>
    MethodDefinition
  }

  /// <summary>
  /// Requires the licence of the named module; the message key is translated when raised from a
  /// session.
  /// </summary>
  [Serializable]
  public class RequiredLicenseAttribute : BaseLicenseAttribute
  {
    public RequiredLicenseAttribute(SystemLicense aLicense)
    {
      switch (aLicense)
      {
        case SystemLicense.MethodDefinition:
          ExceptionMessage = @"NOQualityManagementLicense";
          License.Add(@"RnDSuiteQualityManagement");
          break;
      }
    }
  }
}

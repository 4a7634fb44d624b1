using System;

namespace RnD.Common.Attributes.Licenses
{
  /// <summary>
  /// The licence monitor's names of the licensed modules.
  /// </summary>
  public static class BackgroundMonitor
  {
    /// <summary>Modules a class or method can be bound to by CustomLicenseAttribute.</summary>
    public enum LicenseModules
    {
      /// <summary>Equipment management (RnDSuiteEqMgt).</summary>
      Equipment
    }
  }

  /// <summary>
  /// Requires the licence of the given module for every method it is put on (a class passes it to
  /// its methods); the message key is the one the module's own attribute uses.
  /// </summary>
  [Serializable]
  public class CustomLicenseAttribute : BaseLicenseAttribute
  {
    public CustomLicenseAttribute(BackgroundMonitor.LicenseModules aModule)
    {
      switch (aModule)
      {
        case BackgroundMonitor.LicenseModules.Equipment:
          ExceptionMessage = @"NOChartLicense";
          License.Add(@"RnDSuiteEqMgt");
          break;
      }
    }
  }
}

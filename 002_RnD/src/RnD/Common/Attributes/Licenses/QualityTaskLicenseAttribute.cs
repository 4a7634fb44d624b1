/*
 * Requires the RnDSuiteQualityTask license and fails with the NOQualityTaskLicense message;
 * passing false to the constructor skips the method instead of throwing.
 */
using System;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using RnD.Common.Exceptions;
using RnD.Common.Interfaces;

namespace RnD.Common.Attributes.Licenses
{
  [Serializable]
  public class QualityTaskLicenseAttribute : BaseLicenseAttribute
  {
    private const String EX_MSG = @"NOQualityTaskLicense";
    public QualityTaskLicenseAttribute() 
    {
      ExceptionMessage = EX_MSG;
      License.Add(@"RnDSuiteQualityTask");
    }

    public QualityTaskLicenseAttribute (bool ThrowEx)
      : this()
    {
      ThrowException = ThrowEx;
    }
  }
}
